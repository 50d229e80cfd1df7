/*
 * Maps a uniform level in [0,1] to a value by piecewise-linear interpolation over a table of
 * (level, maximum) points. Confidence holds one table point and raises PropertyChanged only when a
 * field really changes. Section pairs a starting fraction with an int value and also stores that
 * fraction scaled to the int range. ConfidenceDefinedDistribution either draws the level from its
 * generator or takes it from the caller, then hands it with its table to the static GetValue. The
 * constructor does not set the generator, so Generator must be assigned before Draw() or
 * DrawLocked().
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Evdavik.Destiny
{

    [Serializable]
    public struct Section
    {
        public readonly double dStartsAt;

        public readonly int iStartsAt;

        public readonly int value;

        public Section(double StartAt, int value)
        {
            if (StartAt > 1)
            {
                throw new ArgumentException("Section.StartAt > 1.0");
            }

            dStartsAt = StartAt;
            // Scales the fraction to the non-negative int range by truncation, e.g. 0.5 *
            // 2147483647 = 1073741823.5 becomes 1073741823.
            iStartsAt = (int)(StartAt * int.MaxValue);
            this.value = value;
        }

        public override string ToString()
        {
            return string.Format("from {0:0.##}:{1}", dStartsAt, value);
        }
    }

    [Serializable]
    public class Confidence : INotifyPropertyChanged
	{
        private double m_level;

        [XmlAttribute("level")]
        public double level
        {
            get { return m_level; }
            set 
                { 
                    if (value != m_level)
                    {
                        m_level = value;
                        this.OnPropertyChanged("level");
                    }
                }
        }
        
        private double m_maximum;

        [XmlAttribute("maximum")]
        public double maximum
        {
            get { return m_maximum; }
            set 
                {
                    if (value != m_maximum)
                    {
                        m_maximum = value;
                        this.OnPropertyChanged("maximum");
                    }
                }
        }

        public Confidence()
        {
        }

        public Confidence(double level, double maximum)
        {
            // The level is stored rounded to 15 decimal places; the maximum is stored as given.
            this.level = Math.Round(level, 15);
            this.maximum = maximum;
        }

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        #endregion
	}


    [Serializable]
    public class ConfidenceDefinedDistribution: IDistribution
    {
        /// <summary>
        /// The table must be sorted by ascending level, because GetValue scans it in order. The
        /// caller's array is kept by reference, so later changes to it affect draws.
        /// </summary>
        protected readonly Confidence[] m_quantile;
        protected Generator m_zufall;

		public Generator Generator
		{
			get { return m_zufall; }
            set { m_zufall = value; }
		}

        public ConfidenceDefinedDistribution(Confidence[] quantile)
        {
            m_quantile = quantile;
        }

        public double Draw()
        {
            double value = m_zufall.NextDouble();
            return ConfidenceDefinedDistribution.GetValue(value, m_quantile);
        }

        public double DrawLocked()
        {
            double value;

            // Only the generator call is locked; the interpolation runs outside the lock because
            // it only reads the table.
            lock (m_zufall)
            {
                value = m_zufall.NextDouble();
            }

            return ConfidenceDefinedDistribution.GetValue(value, m_quantile);
        }

        /// <summary>
        /// The caller's level is used directly and the generator is not touched.
        /// </summary>
        public double Draw(double level)
        {
            return ConfidenceDefinedDistribution.GetValue(level, m_quantile);
        }

        public static double GetValue(double level, Confidence[] quantile)
        {
            // A null or empty table gives NaN rather than an exception.
            if (quantile==null || quantile.Length==0)
            {
                return double.NaN;
            }
            
            // Levels at or below the first point clamp to its maximum, and levels above the last
            // point clamp to the last maximum further down.
            if (level <= quantile[0].level)
            {
                return quantile[0].maximum;
            }

            for (var i=1;i<quantile.Length;i++)
            {
                if (level <= quantile[i].level)
                {
                    // Reaching index i means the level was above the previous point's level, so
                    // the denominator is positive here. Example: points (0.2, 10) and (0.6, 30)
                    // with level 0.5 give 10 + 20 * 0.3 / 0.4 = 25.
                    return quantile[i-1].maximum + ((quantile[i].maximum - quantile[i-1].maximum)*(level - quantile[i-1].level) / (quantile[i].level - quantile[i-1].level));
                }
            }

            return quantile[quantile.Length-1].maximum;
        }

        public override string ToString()
        {
            return "Quantildefiniert";
        }
    }
}
