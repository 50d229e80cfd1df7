/*
 * Holds the impact-analysis settings: selected period, year limit, cumulative flag, target
 * positions and extra positions. It is laid out for XML serialization through its XmlIgnore and
 * XmlArray attributes. Each scalar setter raises PropertyChanged only when the value actually
 * differs.
 */
using norlebex.Risiken.Zielwert;
using Evdavik;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.Risiken
{
    public class ImpactData : INotifyPropertyChanged
    {
        /// <summary>
        /// Index of the selected plan year.
        /// </summary>
        private int period;
        /// <summary>
        /// Null means no year limit.
        /// </summary>
        private int? maxperiods;
        private bool m_kumulative = false;
        private readonly BindingList<Zielposition> zielposition = new BindingList<Zielposition>();
        /// <summary>
        /// Starts as an empty array rather than null.
        /// </summary>
        private string[] morePositions = new string[0];

        /// <summary>
        /// New instances start with two default target positions, each with a limit and a violation
        /// direction.
        /// </summary>
        public ImpactData()
        {
            zielposition = new BindingList<Zielposition>
            {
                new Zielposition { Name = "Finanzrating", Grenze = 4.5, Verletzung  = Zielverletzung.More},
                new Zielposition { Name = "eigenkapitalwirtschaftlichbereinigt", Grenze = 0, Verletzung =  Zielverletzung.Less }
            };
        }

        public int Period
        {
            get => period;
            set
            {
                if (value != period)
                {
                    period = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Period)));
                }
            }
        }

        public int? MaxPeriods
        {
            get => maxperiods;
            set
            {
                if (value != maxperiods)
                {
                    maxperiods = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(MaxPeriods)));
                }
            }
        }

        public bool Kumulative
        {
            get => m_kumulative;
            set
            {
                if (value != m_kumulative)
                {
                    m_kumulative = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Kumulative)));
                }
            }
        }

        /// <summary>
        /// Not serialized itself; XML goes through __Zielposition.
        /// </summary>
        [XmlIgnore]
        public BindingList<Zielposition> Zielposition => zielposition;

        /// <summary>
        /// The getter returns a copy as an array. The setter clears and refills the same
        /// BindingList so bound grids keep their reference, treats null as empty, and always raises
        /// the event.
        /// </summary>
        [XmlArray("Zielposition")]
        public Zielposition[] __Zielposition { get => zielposition.ToArray(); set { zielposition.Clear(); if (value != null) { foreach (var i in value) Zielposition.Add(i); } PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Zielposition))); } }

        [XmlArray("Aenderungsposition")]
        public string[] MorePositions
        {
            get => morePositions;
            set
            {
                // Compares element by element, so assigning an array with equal contents raises no
                // event.
                if (!ArrayExtension.ArrayEquals(value, morePositions, EqualityComparer<string>.Default))
                {
                    morePositions = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(MorePositions)));
                }
            }
        }

        [XmlIgnore]
        public Aenderungspositionen Aenderungspositionen
        {
            get
            {
                // Built fresh on every read; null entries are skipped and each name is wrapped
                // with the flag false.
                var res = new Aenderungspositionen();
                if (MorePositions != null)
                    res.Positionen.AddRange(MorePositions.Where(x => x != null).Select(x => new Aenderungsposition(x, false)));
                return res;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
