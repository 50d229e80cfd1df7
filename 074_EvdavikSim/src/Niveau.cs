using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;
using Evdavik.Framework.Simulation;

namespace Evdavik.Sim
{
	/// <summary>
	/// Enregistrement récoltant le <see cref="value"/> d'un <see cref="Niveau"/> de risque de retard<para/>
	/// et les ressources pour lesquelles il faut utiliser ce <see cref="Niveau"/> (<see cref="worksAs"/>).
	/// </summary>
	/// <remarks>
	/// Par soucis de simplification de la modélisation l'ensemble des ressources humaines fait partie des "ressources".
	/// </remarks>
    public class Niveau : INotifyPropertyChanged, IComparable<Niveau>
    {
		/// <summary>Champs de <see cref="value"/>.</summary>
		double m_value;

		/// <summary>Notification d'un changement de propriété.</summary>
		public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged(string key)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(key));
        }

		/// <summary>Nouvelle valeur <paramref name="value"/>.</summary>
		[XmlAttribute]
		public double value
		{
			get { return m_value; }
			set
			{
				m_value = value;
				OnPropertyChanged("value");
			}
		}

		/// <summary>La famille de ressources concernée par ce <see cref="Niveau"/> de risque.</summary>
		[XmlElement("worksAs")]
        public string[] worksAs { get; set; }

		/// <summary>Ajout d'une famille de ressources à <see cref="worksAs"/>.</summary>
		public void AddWorksAs(string wa)
		{
			if (worksAs == null)
				worksAs = new string[]{ wa };
			else
			{
				// The array is grown by one through a copy, so existing entries keep their order.
				string[] waa = new string[worksAs.Length + 1];
				Array.Copy(worksAs, waa, worksAs.Length);
				waa[worksAs.Length] = wa;
				worksAs = waa;
			}
		}

		/// <summary>Est ce que la <paramref name="key"/> est mentionnée par cet enregistrement <see cref="Niveau"/> ？</summary>
		public bool Matches(string key)
		{
			if (worksAs == null)
				return false;

			// The match is ordinal and ignores case. A null worksAs matches nothing.
			foreach (string s in worksAs)
				if (String.Equals(s, key, StringComparison.OrdinalIgnoreCase))
					return true;
			return false;
		}

		/// <summary>Comparaison du <see cref="value"/> de deux <see cref="Niveau"/>.</summary>
		public int CompareTo(Niveau other)
		{
			// Sorts in descending order of value: with this at 0.9 and other at 0.95, the sign of
			// 0.05 is 1, so this comes after other. A null other throws.
			return Math.Sign(other.value - value);
		}
	}



	/// <summary>
	/// Liste de <see cref="Niveau"/>s pour paramétrer la simulation.
	/// </summary>
    public class NiveauContent : INiveausRequested, INotifyPropertyChanged
    {
		/// <summary>Champs de <see cref="Niveaus"/>.</summary>
		Niveau[] m_Niveaus;

		/// <summary>Notification d'un changement de propriété.</summary>
		public event PropertyChangedEventHandler PropertyChanged;

		public NiveauContent()
		{
			m_Niveaus = new[] { new Niveau { value = 0.95 } };
            m_Niveaus[0].PropertyChanged += NiveauContent_PropertyChanged;
        }

        private void NiveauContent_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The property name passed on is the new value as invariant text, such as "0.95", not
            // "value".
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(
                 (sender as Niveau)?.value.ToString(CultureInfo.InvariantCulture.NumberFormat)));
        }

        /// <summary>Copier tous les <see cref="Niveau"/> depuis <paramref name="Niveaus"/>.</summary>
        public void CopyFrom(Niveau[] Niveaus)
		{
			// Old levels are unsubscribed so they no longer notify through this list. Niveaus must
			// not be null.
			for (int i = 0; i < m_Niveaus.Length; i++)
                m_Niveaus[i].PropertyChanged -= NiveauContent_PropertyChanged;
            m_Niveaus = Niveaus;
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Niveaus)));
			for (int i = 0; i < m_Niveaus.Length; i++)
                m_Niveaus[i].PropertyChanged += NiveauContent_PropertyChanged;
        }

		/// <summary>Les <see cref="value"/> des différents <see cref="Niveau"/> de risque.</summary>
		/// <remarks>
		/// NiveauContent est sauvegardé dans une liste de paramètres,<para/>
		/// qui va être généré en un black-box-model.<para/>
		/// Or il faut un objet simple pour pouvoir facilement être probing et env.
		/// </remarks>
		public IEnumerable<double> Niveaus
		{
			get { return m_Niveaus.Select(x => x.value); }
		}

		
		/// <summary>Liste des niveaux de risque avec pour chacun la famille de ressources concernée</summary>
		[XmlElement("Niveau")]
		public Niveau[] __Niveaus
		{
			get { return m_Niveaus; }
			set
			{
				// A null or empty array is ignored, so at least one level is kept.
				if (value != null && value.Length >= 1)
					CopyFrom(value);
			}
		}


		/// <summary>Récupérer le <see cref="Niveau.value"/> attitré à la <paramref name="key"/>.</summary>
		public double this[string key]
		{
			get
			{
				Niveau n = Array.Find(m_Niveaus, x => x.Matches(key));
				if (n != null)
					return n.value;
				// With no matching family this falls back to 0.95, the same value as the default
				// level.
				return 0.95;
			}
		}

		/// <summary>Position du <see cref="Niveau"/> attitré à la <paramref name="key"/>.</summary>
		public int IndexOf(string key)
		{
			// Returns -1 when no family matches.
			return Array.FindIndex(m_Niveaus, x => x.Matches(key));
		}

		/// <summary>Le <see cref="Niveau"/> à la <paramref name="index"/>ème place.</summary>
		public double this[int index]
			=> m_Niveaus[index].value;

		/// <summary>Le nombre de <see cref="Niveau"/> différents.</summary>
		public int Length
			=> m_Niveaus.Length;

		/// <summary>La plus petite différence entre deux <see cref="Niveau"/> risque adjacents.</summary>
		public double SmallestRest
		{
			get
			{
				List<double> congestionNiv = Niveaus.ToList();
				congestionNiv.Sort();
				// The margin is the lowest level or 1 minus the highest, whichever is smaller. For
				// {0.9, 0.95} this gives min(0.9, 0.05) = 0.05.
				return Math.Min(congestionNiv.First(), (1d - congestionNiv.Last()));
			}
		}

		/// <summary>La plus grande discontinuités entre deux <see cref="Niveau"/> de congestion max.</summary>
		public void Limits(out double lower, out double upper)
		{
			// Bounds 0 and 1 are added so the gaps below the lowest level and above the highest
			// also count. For {0.5, 0.95} the gaps are 0.5, 0.45 and 0.05, giving lower 0 and
			// upper 0.5.
			List<double> l = new List<double>() { 0 };
			l.AddRange(Niveaus);
			l.Add(1d);
			l.Sort();

			double max = 0;
			int idx = 0;
			// The strict comparison keeps the first of several equal gaps.
			for (int i = 1, e = l.Count - 1; i <= e; i++)
				if (l[i] - l[i - 1] > max)
				{
					max = l[i] - l[i - 1];
					idx = i;
				}
			lower = l[idx - 1];
			upper = l[idx];
		}

		
		/// <summary>Le <see cref="SettingsKey{NiveauContent}"/> par défaut pour les <see cref="NiveauContent"/>.</summary>
		public static readonly SettingsKey<NiveauContent> DefaultSettingsName = (SettingsKey<NiveauContent>)"Niveaus";
    }
}
