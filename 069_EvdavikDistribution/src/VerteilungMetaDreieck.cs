/*
 * Triangular description whose Min, Mod and Max are Cabinet objects rather than numbers; it
 * returns an empty description and a NaN expected value, and never counts as empty.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace Evdavik.Distribution
{
    public class VerteilungMetaDreieck : Illustration
    {
        public VerteilungMetaDreieck() : base()
        {
        }

        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            return string.Empty;
        }

        /// <summary>
        /// Each Cabinet is inserted through string.Format, so an unset one appears as an empty
        /// position.
        /// </summary>
        public override string HtmlFormula()
        {
            return string.Format("<html><span style='font-family:symbol'>D</span>({0},{1},{2})</html>", m_Min, m_Mod, m_Max);
        }

        /// <summary>
        /// Reads the fields directly, because the getters would replace a null with a new Cabinet
        /// and hide it; the result is one message per unset value joined with CRLF, or empty.
        /// </summary>
        public override string Validate()
        {
            List<string> text = new List<string>();
            if (m_Max == null)
            {
                text.Add("Max=n.def.");
            }
            if (m_Mod == null)
            {
                text.Add("Mod=n.def.");
            }
            if (m_Min == null)
            {
                text.Add("Min=n.def.");
            }
            return String.Join("\r\n", text.ToArray());
        }

        public override double Erwartungswert()
        {
            return Double.NaN;
        }

        public override bool IsEmpty()
        {
            return false;
        }
        /// <summary>
        /// The getter creates a Cabinet on first read, so callers never see null; the setter stores
        /// any value, even null or the same one, and always raises PropertyChanged.
        /// </summary>
        public Cabinet Max
        {
            get
            {
                if (m_Max == null)
                {
                    m_Max = new Cabinet();
                }
                return m_Max;
            }
            set
            {
                m_Max = value;
                OnPropertyChanged("Max");
            }
        }

        public Cabinet Min
        {
            get
            {
                if (m_Min == null)
                {
                    m_Min = new Cabinet();
                }
                return m_Min;
            }
            set
            {
                m_Min = value;
                OnPropertyChanged("Min");
            }
        }

        public Cabinet Mod
        {
            get
            {
                if (m_Mod == null)
                {
                    m_Mod = new Cabinet();
                }
                return m_Mod;
            }
            set
            {
                m_Mod = value;
                OnPropertyChanged("Mod");
            }
        }

        private Cabinet m_Max;
        private Cabinet m_Min;
        private Cabinet m_Mod;
    }
}
