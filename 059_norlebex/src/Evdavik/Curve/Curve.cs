/*
 * Holds a curve's parameters (four control points, Sigma, SigmaGrowth, Phase, Cycle, Amplitude and
 * two maxima) and reports changes through PropertyChanged. The points live in one array reached
 * through the nested PointCollection, whose change events the curve re-raises as its own.
 * CreateQuantilSequenz copies Sigma and SigmaGrowth into a QuantilSequenz, which lazily builds a
 * per-period table of growing spread values and interpolates it.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using Evdavik.Destiny;

namespace Evdavik.Curve
{
	public class Curve : System.ComponentModel.INotifyPropertyChanged
	{
		private float m_sigma;
		private float m_sigmagrowth;
		private float m_phase;
		private float m_cycle;
		private float m_amplitude;

		protected PointF[] m_points;
		protected PointCollection m_pc;

		public event PropertyChangedEventHandler PropertyChanged;

		private float m_BezierMax;
		/// <summary>
		/// Unlike Sigma and the other parameters, this setter and EpsilonMax's raise
		/// PropertyChanged even when the value is unchanged.
		/// </summary>
		public float BezierMax
		{
			get
			{
				return m_BezierMax;
			}
			set
			{
				m_BezierMax = value;
				PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("BezierMax"));
			}
		}

		private float m_EpsilonMax;
		public float EpsilonMax
		{
			get
			{
				return m_EpsilonMax;
			}
			set
			{
				m_EpsilonMax = value;
				PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("EpsilonMax"));
			}
		}

		/// <summary>
		/// Sigma scaled by EpsilonMax / q95; the setter applies the inverse, so for nonzero
		/// EpsilonMax the value set reads back, apart from float rounding.
		/// </summary>
		public float NormSigma
		{
			get
			{
				return (float)(Sigma * EpsilonMax / q95);
			}
			set
			{
				Sigma = (float)value / EpsilonMax * q95;
			}
		}


		/// <summary>
		/// Computed once when the type is first used, and shared with QuantilSequenz.Update.
		/// </summary>
		public static readonly float q95 = (float)norm.qnorm(0.95);

		public const int periods = 30;

		public Curve()
		{
			m_points = new PointF[4];
			for (int i = 0; i < m_points.Length; i++)
			{
				// Spreads X evenly over the periods: i * 30 / 3 gives 0, 10, 20 and 30, with every
				// Y left at 0.
				m_points[i].X = (int)Math.Floor(i * periods / (m_points.Length - 1.0));
			}
			m_pc = new PointCollection(this);
			m_pc.PointChanged += PointChanged;
		}

		/// <summary>
		/// Re-raises with the same event args but the curve as sender, so point edits reach Curve
		/// listeners under the name "Point".
		/// </summary>
		void PointChanged(object sender, PropertyChangedEventArgs args)
		{
			PropertyChanged?.Invoke(this, args);
		}

		protected void OnPropertyChanged(string property)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(property));
		}

		public PointCollection Point
		{
			get
			{
				return m_pc;
			}
		}

		/// <summary>
		/// The indexer and Assign write straight into the owning curve's array and raise
		/// PointChanged.
		/// </summary>
		public class PointCollection
		{
			public PropertyChangedEventHandler PointChanged;
			private readonly Curve m_curve;

			public PointCollection(Curve curve)
			{
				m_curve = curve;
			}

			public PointF this[int index]
			{
				get
				{
					return m_curve.m_points[index];
				}
				set
				{
					m_curve.m_points[index] = value;
					PointChanged?.Invoke(this, new PropertyChangedEventArgs("Point"));
				}
			}

			public PointF[] ToArray()
			{
				// Returns a copy, so edits to it neither reach the curve nor raise events.
				return m_curve.m_points.ToArray();
			}

			public void Assign(PointF[] pts)
			{
				// Arrays of any other length are ignored without an event.
				if (pts.Length == 4)
				{
					bool ok = true;
					for (int i = 0; i < 4 - 1; i++)
					{
						ok = ok && pts[i].X < pts[i + 1].X;
					}
					// Unless X strictly increases (e.g. 0, 10, 10, 30 fails), the input is
					// replaced by four flat points at X 0, 10, 20, 30.
					if (!ok)
						pts = new PointF[]
						{
						new PointF(0,0),
						new PointF(10,0),
						new PointF(20,0),
						new PointF(30,0),
						};
					// The accepted array itself is stored, so later writes to it by the caller
					// change the curve without an event.
					m_curve.m_points = pts;
					PointChanged?.Invoke(this, new PropertyChangedEventArgs("Point"));
				}
			}
		}

		public float Sigma
		{
			get
			{
				return m_sigma;
			}
			set
			{
				if (value != m_sigma)
				{
					m_sigma = value;
					OnPropertyChanged("Sigma");
				}
			}
		}

		public float SigmaGrowth
		{
			get
			{
				return m_sigmagrowth;
			}
			set
			{
				if (value != m_sigmagrowth)
				{
					m_sigmagrowth = value;
					OnPropertyChanged("SigmaGrowth");
				}
			}
		}

		public float Phase
		{
			get
			{
				return m_phase;
			}
			set
			{
				if (value != m_phase)
				{
					m_phase = value;
					OnPropertyChanged("Phase");
				}
			}
		}

		public float Cycle
		{
			get
			{
				return m_cycle;
			}
			set
			{
				if (m_cycle != value)
				{
                    m_cycle = value;
                    OnPropertyChanged("Cycle");
                }
			}
		}

		public float Amplitude
		{
			get
			{
				return m_amplitude;
			}
			set
			{
				if (m_amplitude != value)
				{
					m_amplitude = value;
					OnPropertyChanged("Amplitude");
				}
			}
		}

		public QuantilSequenz CreateQuantilSequenz()
		{
			// Copies Sigma and SigmaGrowth at call time; later changes on the curve do not reach
			// the returned sequence.
			return new QuantilSequenz(periods) { Sigma = this.Sigma, SigmaGrowth = this.SigmaGrowth };
		}

		public class QuantilSequenz
		{
			private float m_sigma;
			private float m_sigmagrowth;
			private readonly double[] m_table;
			/// <summary>
			/// True until the table matches the current Sigma and SigmaGrowth; set at construction
			/// and by either setter on a real change.
			/// </summary>
			private bool m_invalid;

			public QuantilSequenz(int periods)
			{
				m_table = new double[periods];
				m_invalid = true;
			}

			public float Sigma
			{
				get

				{
					return m_sigma;
				}
				set
				{
					if (value != m_sigma)
					{
						m_sigma = value;
						m_invalid = true;
					}
				}
			}

			public float SigmaGrowth
			{
				get
				{
					return m_sigmagrowth;
				}
				set
				{
					if (value != m_sigmagrowth)
					{
						m_sigmagrowth = value;
						m_invalid = true;
					}
				}
			}

			private void Update()
			{
				double tmp = 0;
				double growth = 1;
				double q95 = Curve.q95;
				// Period i adds step0 * SigmaGrowth^(2i) to a running sum and stores q95 *
				// sqrt(sum). With SigmaGrowth 1 the sum after period i is (i + 1) * step0, so
				// entries grow as sqrt(i + 1) and table[3] is twice table[0].
				double step0 = Sigma * Sigma / q95 / q95;
				double dgrowth = SigmaGrowth;
				for (int i = 0; i < m_table.Length; i++)
				{
					tmp += step0 * growth * growth;
					growth *= dgrowth;
					m_table[i] = q95 * Math.Sqrt(tmp);
				}
				m_invalid = false;
			}

			public double Quantil(double t)
			{
				if (m_invalid)
					Update();

				// Truncation goes toward zero: t = 2.5 gives index 2 and offset 0.5, so the
				// midpoint of table[2] and table[3] is returned. For a table of n entries, any t
				// from n - 1 on returns the last entry; t of -1 or below gives a negative index
				// and the array access throws.
				int index = (int)Math.Truncate(t);
				double offset = t - index;
				if (index + 1 >= m_table.Length)
					return m_table[m_table.Length - 1];
				double value = m_table[index];
				double nextvalue = m_table[index + 1];

				return value + offset * (nextvalue - value);
			}

			public double Quantil(int T)
			{
				if (m_invalid)
					Update();

				// T from the last index on returns the last entry; a negative T throws at the
				// array access.
				if (T + 1 >= m_table.Length)
					return m_table[m_table.Length - 1];

				return m_table[T];

			}
		}

	}
}
