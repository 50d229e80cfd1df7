/*
 * Summarizes one vector of simulated values: mean, standard deviation, a one-sided semideviation,
 * optional skewness and kurtosis, a list of quantile levels with conditional tail means and
 * time-adjusted quantiles, plus correlations, all persisted through XML serialization.
 * InitializeAll is the main path: it computes the moments over the finite values, then
 * CreateQuantile sorts the data fully or partially and fills the quantile list. If the mean comes
 * out non-finite on a large vector, it recomputes the moments on the finite prefix. ReverseNiveau,
 * taken from the NiveauCache, decides which tail is measured and flips signs in VaR, DVaR and
 * DCVaR. Quantil holds one level with its value, cvar and optional time-adjusted value.
 */
using Evdavik.Algebra;
using Evdavik.Numerics;
using Evdavik.DropZone.Results;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Globalization;

namespace Evdavik.DropZone
{
	/// <summary>
	/// Properties Summary for a simulation result
	/// </summary>
	[Serializable]
	public partial class Summary : IEquatable<Summary>
	{
		/// <summary>mean value</summary>
		public double mw;
		/// <summary>standard deviation</summary>
		public double mabw;

		/// <summary>If True, the niveaus of all quantiles mean the "Nachfallvolumen" i.e. 0.99 -> 0.001 </summary>
		public bool ReverseNiveau;

		/// <summary>number of regular valid samples</summary>
		public int regularsamples;
		/// <summary>number of aborted samples</summary>
		public int abortedsamples;
		public long memory;
		private histogram histogram;

		public histogram Histogram { get => histogram;
			set => histogram = value;
		}
		/// <summary>
		/// Not written to XML and not deep-copied by Clone, so a clone shares the same instance.
		/// </summary>
		[XmlIgnore]
		public histogram Histogram2 { get; set; }

		/// <summary>
		/// Created on first access through Figures, so EqualValues and otherElements always see an
		/// instance; it is kept out of XML and written through otherElements instead.
		/// </summary>
		protected Figures m_Figures;
		[XmlIgnore]
		public Figures Figures => m_Figures ?? (m_Figures = new Figures());

		public double? conditionalmw => Figures?[ResultFigureType.conditionalmw];

		public double? conditionalstdabw => Figures?[ResultFigureType.conditionalstdabw];



		/// <summary>
		/// Excluded from XML; set by InitializeAll and shared by reference with clones.
		/// </summary>
		[XmlIgnore]
		public Results.SimulatedVector SimulatedVector { get; set; }

		/// <summary>
		/// Leaves m_name null; GetHashCode, ToString and InitializeAll (through Name.Period) read
		/// the name, so those calls need a named instance.
		/// </summary>
		public Summary()
		{

		}

		public Summary(IResultName name)
		{
			m_name = name;
		}


		/// <summary>
		/// MemberwiseClone copies every field shallowly and only Histogram and Figures are then
		/// replaced with their own clones, so the quantile and correlation lists, Histogram2 and
		/// SimulatedVector stay shared with the original.
		/// </summary>
		public Summary Clone()
		{
			Summary q = (Summary)this.MemberwiseClone();
			if (Histogram != null)
			{
				q.Histogram = Histogram.Clone();
			}
			if (m_Figures != null)
			{
				// Tests m_Figures rather than Figures so that cloning an instance that never
				// touched Figures does not create one.
				q.m_Figures = Figures.Clone();
			}
			return q;
		}

		/// <summary>
		/// Equal when EqualValues holds and the names match, two null names counting as a match; a
		/// null q is rejected inside EqualValues before q.m_name is read.
		/// </summary>
		public bool Equals(Summary q)
		{
			if (!EqualValues(q)) return false;
			if (this.m_name == null)
			{
				if (q.m_name != null) return false;
			}
			else if (!this.m_name.Equals(q.m_name))
				return false;
			return true;
		}

		public bool EqualValues(Summary q)
		{
			if (q == null)		return false;
			if (ReferenceEquals(q, this))		return true;

			// Mean and standard deviation are compared with the Eq extension rather than ==.
			if (!mw.Eq(q.mw) ||
			    !mabw.Eq(q.mabw))
			{
				return false;
			}

			if (ReverseNiveau != q.ReverseNiveau ||
			    regularsamples != q.regularsamples ||
			    abortedsamples != q.abortedsamples ||
			    memory != q.memory)
			{
				return false;
			}

			if (Histogram == null)
			{
				if (q.Histogram != null)		return false;
			}
			else if (!Histogram.Equals(q.Histogram))		return false;

			// Reading Figures on both sides creates an empty Figures object wherever none existed
			// yet.
			if (!Figures.Equals(q.Figures))			return false;


			if (!quantile.ContainsSameElementsAs(q.quantile))
			{
				return false;
			}
			if (!m_correlations.ContainsSameElementsAs(q.m_correlations))
			{
				return false;
			}
			return true;
		}
		public override bool Equals(object obj) => Equals(obj as Summary);

		/// <summary>
		/// The hash depends only on the name, which is consistent with Equals because equal
		/// summaries have equal names; summaries sharing a name but not values share a hash.
		/// </summary>
		public override int GetHashCode()
		{
			return m_name.GetHashCode();
		}
		/// <summary>
		/// Returns a hash value, regardless of the Name
		/// </summary>
		/// <returns></returns>
		public int GetValueOnlyHashCode()
		{
			// Combines three hashes by bitwise OR after shifting mabw's hash by 1 bit and the
			// sample count by 8 bits, e.g. regularsamples 3 contributes 0x300; the name is left
			// out, matching EqualValues rather than Equals.
			return (mw.GetHashCode()) | (mabw.GetHashCode() << 1) | (regularsamples<<8);
		}


		/// <summary>
		/// Fills the summary from one vector: moments over the finite values, then the quantile
		/// list, which can reorder vector.data in place (a full sort when fullsort is set).
		/// MitSchiefe adds skewness and kurtosis to Figures. The vector must arrive unsorted.
		/// </summary>
		public unsafe void InitializeAll(BufVector vector, NiveauCache nc, bool fullsort, bool MitSchiefe = false)
		{
			if (vector.IsSorted) throw new InvalidOperationException("unexpected sorted vector");
			SimulatedVector = new SimulatedVector(vector.data); // Take the original vector for estimating sensitivities with respect to point estimates
			int anz = vector.data.Length;  // must not be changed
			// Set before XXX, which uses ReverseNiveau to choose between the lower and the upper
			// semideviation.
			ReverseNiveau = nc.Reversed;
			fixed (double* data = vector.data)
			{
				int within;
				// XXX counts NaN and infinite values into within and leaves them out of mean and
				// stdev; anz 10000 with 25 such values gives regularsamples 9975.
				XXX(data, anz, out within,MitSchiefe);
				regularsamples = anz - within;
			}
			quantile = new List<Quantil>(nc.Length);
			// A zero spread means each level gets the mean as value, cvar and time-adjusted value,
			// with no sorting.
			if (mabw == 0)
			{
				for (int i = 0; i < nc.Length; i++)
				{
					quantile.Add(new Quantil(nc.DisplayNiveau(i), mw, mw,mw));
				}
			}
			else
			{
				// Uses Name.Period, so this path needs a named summary.
				CreateQuantile(vector, nc, fullsort, Name.Period);

				// Wenn der lineare Mittelwert berechnet werden kann (damit via Formel und damit "solider" berechnet wird), 
				// wird auch ein NaN-Mittelwert mit anderen Werten überschrieben, die so gar nicht mehr
				// in der Verteilung vorkommen.
				// dann wird auch noch die Varianz quatsch
				if (mw.IsNaNOrInfinity() && anz > 1000 && vector.data[anz - 1].IsNaNOrInfinity())
				{
					fixed (double* data = vector.data)
					{
						// Example: anz 5000 gives pos 4995, the start of the top 0.1 percent.
						int pos = anz - anz / 1000;     // je näher am Max, desto weniger NaN erwartet und damit desto größer die Chance,
														//                                        dass der lineare Mittelwert auch einen sinnvollen Wert liefert.

						if (!vector.data[pos].IsNaNOrInfinity())
						{
							while (!vector.data[pos].IsNaNOrInfinity()) pos++; // den ersten NaN finden
							// Recomputes mean, stdev and semideviation over data[0..pos) with the
							// overload that does not count NaN; the scan above stops at anz-1 at
							// the latest, because that element is non-finite; regularsamples keeps
							// its earlier count.
							XXX(data, pos, MitSchiefe);
						}
					}
				}
			}

			// es kann ja sein, dass der 99.9% Wert nicht NaN ist, aber der 100

			if (mw.IsNaNOrInfinity() && anz > 1000 && vector.data[anz - 1].IsNaNOrInfinity())
			{
				int pos = anz - anz / 1000;     // je näher am Max, desto weniger NaN erwartet und damit desto größer die Chance,
												//                                        dass der lineare Mittelwert auch einen sinnvollen Wert liefert.

				if (!vector.data[pos].IsNaNOrInfinity())
				{
					while (!vector.data[pos].IsNaNOrInfinity()) pos++; // den ersten NaN finden
					fixed (double* data = vector.data)
					{
						XXX(data, pos, MitSchiefe);
					}
				}
			}
		}

		/// <summary>
		/// Converts a level to an item index by rounding niveau times the length; niveau 0.99 with
		/// 1000 items gives 990.
		/// </summary>
		public static double SingleQuantile(double niveau, double[] data) => SingleQuantile((int)Math.Round(niveau * data.Length), data);

		/// <summary>
		/// Pins the array and hands QLargestItem pointers to the first and last elements.
		/// </summary>
		public static unsafe double SingleQuantile(int qItem, double[] data)
		{
			fixed (double* vector = data)
			{
				return QLargestItem(qItem, vector, vector + data.Length - 1, vector);
			}
		}

		/// <summary>
		/// Same index conversion as SingleQuantile, passed to the almost-sorted selection routine.
		/// </summary>
		public static double SingleQuantileAlmostSorted(double niveau, double[] data) => SingleQuantileAlmostSorted((int)Math.Round(niveau * data.Length), data);

		public static unsafe double SingleQuantileAlmostSorted(int qItem, double[] data)
		{
			fixed (double* vector = data)
			{
				return QLargestItemAlmostSorted(qItem, vector, vector + data.Length - 1, vector);
			}
		}

		/// <summary>berechnet den Mittelwert über den angegebenen Datenbereich</summary>        
		public static unsafe double Mean(double[] data)
		{
			fixed (double* vector = data)
			{
				return Mean(vector, data.Length);
			}
		}

        /// <summary>berechnet den Mittelwert über den angegebenen Datenbereich</summary>        
        public static unsafe double Mean(double* data, int anz)
		{
			// Plain sum over count; anz 0 gives 0/0, i.e. NaN, and any NaN or infinite element
			// carries into the result.
			double r = 0;
			for (int i = anz; i > 0; i--) r += *data++;
			return r / anz;
		}

		/// <summary>berechnet den Mittelwert (und CountNaN, falls existent) über den angegebenen Datenbereich</summary>        
		public static unsafe double Mean(double* data, int anz, out int CountNaN)
		{
			// Skips non-finite values and divides by the finite count; {1, NaN, 3} gives CountNaN
			// 1 and mean 2, while input with no finite values gives NaN.
			double r = 0;
			CountNaN = 0;
			int i = anz;
			while (i > 0) 
			{ 
				if ((*data).IsNaNOrInfinity()) CountNaN++;
				else r += *data;
				i--;
				data++;

			}
			return r / (anz - CountNaN);
		}

		/// <summary>
		/// Moments over all anz values with no NaN handling, used for the recovery prefix; the
		/// semideviation is stored under the lowersemivariance key in either direction.
		/// </summary>
		private unsafe void XXX(double* data, int anz, bool MitSchiefe)
		{
			mw = Mean(data, anz);
			mabw = StDev(data, anz, mw);
			Figures[ResultFigureType.lowersemivariance] = ReverseNiveau ? LowerHalfVariance(data, anz, mw) : UpperHalfVariance(data, anz, mw);

			if (MitSchiefe)
			{
				Figures[ResultFigureType.schiefe] = StSchiefe(data, anz, mw, mabw);
				Figures[ResultFigureType.woelbung] = StWoelbung(data, anz, mw, mabw);
			}
		}
		
		/// <summary>
		/// Like the other XXX, but mean and stdev skip non-finite values and report their count;
		/// semideviation, skewness and kurtosis still read every value.
		/// </summary>
		private unsafe void XXX(double* data, int anz, out int CountNan, bool MitSchiefe)
		{
			mw = Mean(data, anz, out CountNan);
			mabw = StDev(data, anz, mw, CountNan);
			Figures[ResultFigureType.lowersemivariance] = ReverseNiveau ? LowerHalfVariance(data, anz, mw) : UpperHalfVariance(data, anz, mw);

			if (MitSchiefe)
			{
				Figures[ResultFigureType.schiefe] = StSchiefe(data, anz, mw, mabw);
				Figures[ResultFigureType.woelbung] = StWoelbung(data, anz, mw, mabw);
			}
		}

		public IResultName Name { get => m_name;
		}
		protected IResultName m_name;

		/// <summary>
		/// The result passes EqualValues against the original but passes Equals only if the names
		/// match.
		/// </summary>
		public Summary Clone(IResultName newname)
		{
			Summary eb = Clone();
			eb.m_name = newname;
			return eb;
		}
		
		/// <summary>
		/// set the main fields (mw, mabw) to a constant value used by preview and abort results
		/// </summary>		
		public void SetConstant(double constantvalue, NiveauCache nc)
		{
			// With nc null only mw and mabw change and an existing quantile list stays; otherwise
			// each level gets the constant.
			mw = constantvalue;
			mabw = 0;
			if (nc!=null)
			{
				ReverseNiveau = nc.Reversed; // necessary for net-results where no simulation is done
				quantile = new List<Quantil>(nc.Length);
				for (int i = 0; i < nc.Length; i++)
				{
					quantile.Add(new Quantil(nc.DisplayNiveau(i), constantvalue, constantvalue, constantvalue));
				}
			}
		}

		public void Initialize(double constantvalue, NiveauCache nc, int CountNonAborted, int CountAborted, double AbortedValue)
		{
			// Models a two-point result: CountNonAborted samples at constantvalue and CountAborted
			// at AbortedValue. For 90 at 10 and 10 at 0, kleinerNiveau is 0.1 and mw = 900/100 =
			// 9. If both counts are zero, the divisions yield NaN.
			int countall = CountAborted + CountNonAborted;
			double kleinerNiveau = ((double)CountAborted) / countall;
			mw = (CountNonAborted * constantvalue + CountAborted * AbortedValue) / countall;
            // For the example above the weighted squares are 90·1 + 10·81 = 900, divided by 101,
            // giving about 2.985.
            mabw = Math.Sqrt((CountNonAborted * (constantvalue - mw) * (constantvalue - mw) + CountAborted * (AbortedValue - mw) * (AbortedValue - mw)) / (countall + 1));
            ReverseNiveau = nc.Reversed;
			quantile = new List<Quantil>(nc.Length);
			// Each level takes whichever value lies there; the aborted value covers the
			// kleinerNiveau share at its end. In the non-reversed case with AbortedValue 0 below
			// 10, level 0.05 gets 0 and level 0.95 gets 10.
			for (int i = 0; i < nc.Length; i++)
			{
				if (nc.Reversed)
				{
					// Reversed levels are stored as 1 - niveau, as in CreateQuantile; niveau 0.01
					// becomes 0.99, and with AbortedValue 0 below 10 it gets 0, because 0.99 is
					// not below 0.1.
					double invniveau = 1.0 - nc.Niveaus[i];
                    double aborted;
                    if (AbortedValue < constantvalue)
                        aborted = (invniveau < kleinerNiveau) ? constantvalue : AbortedValue;
                    else
                        aborted = (invniveau > kleinerNiveau) ? constantvalue : AbortedValue;
                    // m_quantile is the list just assigned through the quantile property, since a
                    // non-null value always passes its setter.
                    m_quantile.Add(new Quantil(invniveau, aborted, aborted,aborted));
                }
                else
                {
					double aborted;
                    if (AbortedValue < constantvalue)
                        aborted = (nc.Niveaus[i] > kleinerNiveau) ? constantvalue : AbortedValue;
                    else
                        aborted = (nc.Niveaus[i] < kleinerNiveau) ? constantvalue : AbortedValue;
                    m_quantile.Add(new Quantil(nc.Niveaus[i], aborted, aborted, aborted));
                }
			}
		}

		/// <summary>
		/// Sets only the two moments; quantiles and Figures stay as they were.
		/// </summary>
		public void SetMittelwertStdAbw(double mittelwert, double stdabw)
		{
			mw = mittelwert;
			mabw = stdabw;
		}

		/// <summary>
		/// Moments over the whole vector without NaN handling; run this before SetSchiefe and
		/// SetQuantile, which read mw and mabw.
		/// </summary>
		public unsafe void SetMittelwertStdAbw(BufVector vector)
		{
			fixed (double* data = vector.data)
			{
				mw = Mean(data, vector.data.Length);
				mabw = StDev(data, vector.data.Length, mw);
			}
		}

		/// <summary>
		/// Reads the current mw and mabw, so call this after SetMittelwertStdAbw.
		/// </summary>
		public unsafe void SetSchiefe(BufVector vector)
		{
			fixed (double* data = vector.data)
			{
				Figures[ResultFigureType.schiefe] = StSchiefe(data, vector.data.Length, mw, mabw);
				Figures[ResultFigureType.woelbung] = StWoelbung(data, vector.data.Length, mw, mabw);
			}
		}


		public Correlation AddCorrelation(string name, int period, int alt, double coefficient)
		{
			Correlation c = new Correlation(name, period, alt, coefficient);
			(m_correlations ?? (m_correlations = new List<Correlation>())).Add(c);
			return c;
		}

		/// <summary>
		/// Appends without checking for an existing entry at the same level; Quantilwert, CVar and
		/// TimeAdj return the first match.
		/// </summary>
		public void AddQuantil(double niveau, double value, double cvar, double? timeadj)
		{
			if (m_quantile == null) m_quantile = new List<Quantil>();
			m_quantile.Add(new Quantil(niveau, value, cvar, timeadj));
		}


		/// <summary>
		/// The quantile step of InitializeAll with an explicit period and no moment computation, so
		/// mw and mabw must already describe this vector; mabw 0 leads to constant levels.
		/// </summary>
		public void SetQuantile(BufVector vector, NiveauCache nc, bool fullsort, int period)
		{
			ReverseNiveau = nc.Reversed;
			quantile = new List<Quantil>(nc.Length);
			if (mabw == 0)
			{
				for (int i = 0; i < nc.Length; i++)
				{
					quantile.Add(new Quantil(nc.DisplayNiveau(i),mw, mw,mw));
				}
			}
			else
			{
				CreateQuantile(vector, nc, fullsort, period);
			}
		}


		/// <summary>
		/// Constant quantiles at every level, as in SetConstant, but mw and mabw are left
		/// unchanged.
		/// </summary>
		public void SetQuantile(double constantvalue, NiveauCache nc)
		{
			ReverseNiveau = nc.Reversed;
			quantile = new List<Quantil>(nc.Length);
			for (int i = 0; i < nc.Length; i++)
			{
				quantile.Add(new Quantil(nc.DisplayNiveau(i), constantvalue, constantvalue, constantvalue));
			}
		}

		/// <summary>erendet sortiert oder unsortiert den Vektor, aktualisiert */sorted</summary>
		internal unsafe void CreateQuantile(BufVector vector, NiveauCache nc, bool fullsort, int period)
		{
			// fullsort sorts the whole vector, skipped if it is already sorted. Otherwise the
			// niveau-directed quicksort gets the levels including the time-adjusted ones for
			// period, which are the levels fractile_sorted reads below.
			if (fullsort)
			{
				if (!vector.IsSorted)
				{
					vector.Sort();
				}
			}
			else
			{
				fixed (double* data = vector.data)
				{
					// sortedniveaus dürfen nicht mit sortvariant zurück kommen, da sonst Quantile berechnet werden können, die
					// im Prinzip >1 sind (da das orginale 1-0.1% Quantil dann nicht mehr vorhanden wäre)
					double_quicksort_niveaus(nc.IncludeTimeAdjusted(period), data, data + vector.data.Length - 1, data, vector.data.Length);
				}
			}
			int anz = vector.data.Length;
			// Reuses the existing list after clearing it.
			if (m_quantile == null) m_quantile = new List<Quantil>();
            else m_quantile.Clear();
			fixed (double* data=vector.data)
			{
				if (nc.Reversed)
				{
					// suml accumulates the negated sum of the lowest vn values slice by slice, so
					// Niveaus must be visited in non-decreasing order. For anz 1000 and niveaus
					// 0.01 then 0.05, vn is 10 then 50, summing data[0..10) and then data[10..50);
					// cvar is then the negated mean of the lowest vn values.
					double suml = 0;
				    int vl = 0;
                    for (int i = 0; i < nc.Length; i++)
					{
						int vn = (int)Math.Floor(anz * nc.Niveaus[i]);  // Muß in den Schleifen bleiben
						suml -= Sum(data + vl, vn - vl);
						vl = vn;
						m_quantile.Add(new Quantil(1-nc.Niveaus[i], fractile_sorted(data, anz, nc.Niveaus[i]), suml / vn, (double?)fractile_sorted(data, anz, TimeAdjustdedNiveau(nc.Niveaus[i],period))));
					}
				}
				else
				{
					// cvar is the mean of the top vn values; for anz 1000 and niveau 0.99, vn =
					// floor(1000·0.010000000000000009) = 10, averaging data[990..1000). A vn of 0
					// gives 0/0, i.e. NaN.
					for (int i = 0; i < nc.Length; i++)
					{
						int vn = (int)Math.Floor(anz * (1 - nc.Niveaus[i]));
						m_quantile.Add(new Quantil(nc.Niveaus[i], fractile_sorted(data, anz, nc.Niveaus[i]), Mean(data + (anz - vn), vn), (double?)fractile_sorted(data, anz, TimeAdjustdedNiveau(nc.Niveaus[i], period))));
					}
				} 
			}
		}


		/// <summary>stores the datapoints of the quantile array. do not use this from code, This is only for serialization</summary>
		[XmlElement("Quantil")]
		public List<Quantil> quantile
		{
			get => m_quantile;

		    set
			{
				// Once the legacy quantil setter has set loadcompatible, a null arriving here no
				// longer replaces the list it built; otherwise any value, null included, is
				// stored.
				if (value != null || !loadcompatible) m_quantile = value;
			}
		}

		[XmlElement("Correlation")]
		public List<Correlation> correlations
		{
			get => m_correlations;
            set => m_correlations = value;
        }

        /// <summary>used only for loading data in the legacy format</summary>
		[Obsolete]
		public double[] quantil
		{
			get
			{
				return null;
			}
			set
			{
				// These float literals widen with float rounding, so 0.99F is not exactly 0.99,
				// but the 0.0001 tolerance in Quantilwert still matches 0.99. The getter returns
				// null, so nothing is written back in this form.
				double[] niveaus = { 0.99F, 0.975F, 0.95F, 0.05F, 0.025F, 0.01F };
				// Arrays of any other length are ignored and leave the list unchanged; cvar
				// becomes NaN and there is no time-adjusted value.
				if (value.Length == 6)
				{
					m_quantile = new List<Quantil>();
					for (int i = 0; i < 6; i++)
					{
						m_quantile.Add(new Quantil(niveaus[i], value[i], double.NaN, null));
					}
					loadcompatible = true;
				}
			}
		}

		protected List<Quantil> m_quantile;
		protected List<Correlation> m_correlations;

		protected bool loadcompatible;

		/// <summary>
		/// gibt den Quantilins zum angegebenen niveau wert zurück
		/// </summary>
		public double Quantilwert(double niveau)
		{
			// Linear search matching the level within 0.0001, first match wins; NaN when the list
			// is null or nothing matches.
			if (quantile == null) return double.NaN;
			for (int i = 0; i < quantile.Count; i++)
			{
				if (Math.Abs(quantile[i].niveau - niveau) < 0.0001) return quantile[i].value;
			}
			return double.NaN;
		}

		/// <summary>
		/// gibt den Conditional Value at risk
		/// </summary>
		public double CVar(double niveau)
		{
			if (quantile == null) return double.NaN;
			for (int i = 0; i < quantile.Count; i++)
			{
				if (Math.Abs(quantile[i].niveau - niveau) < 0.0001) return quantile[i].cvar;
			}
			return double.NaN;
		}

		/// <summary>
		/// gibt den zeitadjustierten Quantilswert
		/// </summary>
		public double? TimeAdj(double niveau)
		{
			// A null list yields null, while a level not found yields NaN.
			if (quantile == null) return default(double?);
			for (int i = 0; i < quantile.Count; i++)
			{
				if (Math.Abs(quantile[i].niveau - niveau) < 0.0001) return quantile[i].timeadj;
			}
			return double.NaN;
		}

		public double VaR(double niveau)
		{
			// In the reversed case the quantile is negated.
			return ReverseNiveau ? -Quantilwert(niveau) : Quantilwert(niveau);
		}
		public double DVaR(double niveau)
		{
			// Distance from the mean toward the measured tail; reversed with mw 100 and quantile
			// 70 gives 30.
			return ReverseNiveau ? mw - Quantilwert(niveau) : Quantilwert(niveau) - mw;
		}

		/// <summary>
		/// Delta Conditional Value-at-Risk
		/// </summary>
		/// <param name="niveau"></param>
		public double DCVaR(double niveau)
		{
			// In the reversed case CreateQuantile stores cvar as the negated lower-tail mean, so
			// with mw 100 and tail mean 60, cvar -60 plus 100 gives 40.
			return ReverseNiveau ? CVar(niveau) + mw : CVar(niveau) - mw;

		}

		public static double TimeAdjustdedNiveau(double niveau, int period)
		{
			// Level 0.99 with period 1 gives 0.9801; level 0.01 gives 1 - 0.99² = 0.0199; exactly
			// 0.5 is returned as is, and period 0 leaves every level unchanged.
			if (niveau > 0.5)
				return Math.Pow(niveau, period + 1);
			if (niveau < 0.5)
			{
				niveau = 1.0 - niveau;
				return 1.0 - Math.Pow(niveau, period + 1);
			}
			return niveau;
		}


		#region Quantilsberechnung
		/// <summary>
		/// Gibt ein Elemnt anhand des fractile im "emprisichen sinn" das heißt nicht als Kernel ... zurück
		/// </summary>
		/// <param name="xs">sortiertes Array</param>
		/// <param name="n">Anzahl Elemente</param>
		/// <param name="f">Das gesuchte Fractile zwischen 0 und 1</param>
		/// <returns></returns>
		public static unsafe double fractile_sorted(double* xs, int n, double f)
		{
			// If the list is empty then the result is zero.
			if (n <= 0) return 0;

			// Fractiles outside [0, 1] give zero as well.
			if (f < 0.0 || f > 1.0)
			{
				return 0.0;
			}

			// Calculate the "position" of p in terms of indices in
			// the vector and fractional parts between neighboring
			// indices.
			double index = (n - 1) * f;
			// For n 5 and f 0.3: index 1.2, result 0.8·xs[1] + 0.2·xs[2]; f 1 gives index 4 with
			// frac 0, i.e. xs[4].
			int ifloor = (int)Math.Floor(index);
			double frac = index - ifloor;

			// If index is an integer or the last index then just
			// return the value at the indexed position.
			if (frac == 0.0 || (ifloor + 1) >= n)
			{
				return (xs[ifloor]);
			}
			// Otherwise return an interpolation between the adjacent
			// indices.
			return ((1.0 - frac) * xs[ifloor]) + (frac * xs[ifloor + 1]);
		}

		public static unsafe void double_quicksort(double[] d)
		{
			fixed (double* s = d)
			{
				double_quicksort(s, s + d.Length - 1);
			}
		}
		public static unsafe void quicksort_keys(double[] d, int[] i)
		{
			fixed (double* s = d)
			{
				fixed (int* i1 = i)
				{
					// Both end pointers come from d.Length, so i needs at least as many elements
					// as d.
					double_quicksort_keys(s, s + d.Length - 1, i1, i1 + d.Length - 1);
				}
			}
		}

		public static unsafe void quicksort_keys(int[] d, int[] i)
		{
			fixed (int* s = d)
			{
				fixed (int* i1 = i)
				{
					int_quicksort_keys(s, s + d.Length - 1, i1, i1 + d.Length - 1);
				}
			}
		}


		public static unsafe void quicksort_indexed(double[] d, int[] i)
		{
			fixed (double* s = d)
			{
				fixed (int* i1 = i)
				{
					// Only i's range is passed, so i's length sets how many entries are handled.
					double_quicksort_indexed(s, i1, i1 + d.Length - 1);
				}
			}
		}

		#endregion
		#region Stochastische Eigenschaften
		/// <summary>berechnet die Summe über den angegebenen Datenbereich</summary> 
		protected static unsafe double Sum(double* data, int anz)
		{            
			double r=0;
			// anz 0 or less gives 0; CreateQuantile relies on this for its tail slices.
			for (int i=anz;i>0;i--) r+=*data++;
			return r;
		}

		/// <summary>berechnet die Standardabweichung über den angegebenen Datenbereich</summary>         
		protected static unsafe double StDev(double* data, int anz, double mean)
		{
			double r=0;
			for (int i=anz;i>0;i--) 
			{
				double e=*data++ - mean;
				r+=e * e;
			}
			// Divides by anz, not anz - 1; {1, 3} with mean 2 gives sqrt(2/2) = 1.
			return Math.Sqrt(r / anz);
		}
        public static unsafe double LowerHalfVariance(BufVector vector)
        {
            fixed (double* data = vector.data)
            {
                return LowerHalfVariance(data, vector.data.Length, Mean(data, vector.data.Length));
            }
        }

        public static unsafe double UpperHalfVariance(BufVector vector)
        {
            fixed (double* data = vector.data)
            {
                return UpperHalfVariance(data, vector.data.Length, Mean(data, vector.data.Length));
            }
        }

        protected static unsafe double LowerHalfVariance(double* data, int anz, double mean)
        {
            // Squares only the deviations below the mean but divides by the full count; {1, 3}
            // with mean 2 gives sqrt(1/2) ≈ 0.707.
            double r = 0;
            for (int i = anz; i > 0; i--)
            {
                double e = *data++ - mean;
                if (e < 0)
                {
                    r += e * e;
                }
            }
            return Math.Sqrt(r / anz);
        }

        protected static unsafe double UpperHalfVariance(double* data, int anz, double mean)
        {
            double r = 0;
            for (int i = anz; i > 0; i--)
            {
                double e = *data++ - mean;
                if (e > 0)
                {
                    r += e * e;
                }
            }
            return Math.Sqrt(r / anz);
        }


        /// <summary>berechnet die Standardabweichung über den angegebenen Datenbereich</summary>         
        protected static unsafe double StDev(double* data, int anz, double mean, int CountNaN)
		{
			// With no non-finite values this delegates to the plain version; otherwise CountNaN is
			// recounted from zero.
			if (CountNaN == 0) return StDev(data, anz, mean);
			double r=0;
			CountNaN = 0;
			int i=anz;
			while (i>0)
			{
				if ((*data).IsNaNOrInfinity()) CountNaN++;
				else
				{
					double e=*data - mean;
					r+=e * e;
				}
				i--;
				data++;
			}
			return Math.Sqrt(r / (anz - CountNaN));
		}

		public static unsafe double DSchiefe(double[] data)
		{
			fixed (double* vector = data)
			{
				// Mean is computed twice: once as the centre and once inside StDev.
				return StSchiefe(vector, data.Length, Mean(vector, data.Length), StDev(vector, data.Length, Mean(vector, data.Length)));
			}
		}
		public static unsafe double DWoelbung(double[] data)
		{
			fixed (double* vector = data)
			{
				return StWoelbung(vector, data.Length, Mean(vector, data.Length), StDev(vector, data.Length, Mean(vector, data.Length)));
			}
		}

		/// <summary>berechnet die Schiefe über den angegebenen Datenbereich</summary> 
		protected static unsafe double StSchiefe(double* data, int anz, double mean, double stdev)
		{
			double r=0;
			for (int i=anz;i>0;i--) 
			{
				double e=*data++ - mean;
				r+=e * e * e;
			}
			// Third central moment over stdev cubed; a zero stdev divides by zero and gives
			// infinity or NaN.
			return r / anz / Math.Pow(stdev, 3);
		}

		/// <summary>berechnet die Woelbung über den angegebenen Datenbereich</summary> 
		protected static unsafe double StWoelbung(double* data, int anz, double mean, double stdev)
		{
			double r=0;
			for (int i=anz;i>0;i--) 
			{
				double e=*data++ - mean;
				e*=e;
				r+=e * e;
			}
			// Fourth central moment over stdev⁴ with no subtraction of 3, so normally distributed
			// data gives about 3.
			return r / anz / Math.Pow(stdev, 4);
		}
		#endregion

		public override string ToString()
		{
			// Reads m_name, so a name must be set.
			return String.Format("Ergebnis {0} MW={1}", m_name.ToString(), mw);
		}

		/// <summary>
		/// Figures entries are persisted as extra child elements named after their ResultFigureType
		/// keys, with invariant-culture numbers. On reading, Figures is cleared first, and elements
		/// with an unknown name or unparsable text are dropped.
		/// </summary>
		[XmlAnyElement]
		public System.Xml.XmlElement[] otherElements
		{
			get
			{
				var list = new List<System.Xml.XmlElement>();
				var doc = new System.Xml.XmlDocument();
				foreach (var el in Figures.Items)
				{
					var e = doc.CreateElement(el.key.ToString());
					e.InnerText = el.value.ToString(NumberFormatInfo.InvariantInfo);
					list.Add(e);
				}
				return list.ToArray();
			}
			set
			{
				Figures.Clear();
				if (value != null)
				{
					foreach (var el in value)
					{
						if (Enum.TryParse(el.Name, out ResultFigureType key))
						{
							if (double.TryParse(el.InnerText, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out double val))
							{
								Figures[key] = val;
							}
						}
					}
				}
			}
		}
	}

    /// <summary>
    /// One quantile level with its value, conditional tail mean and optional time-adjusted value;
    /// the first three are written as XML attributes.
    /// </summary>
    [Serializable]
    public class Quantil : IEquatable<Quantil>
    {
        [XmlAttribute("niveau")]
        public double niveau { get; set; }


        [XmlAttribute("wert")]
        public double value { get; set; }

        [XmlAttribute("cvar")]
        public double cvar { get; set; }

        [XmlIgnore]
        public double? timeadj { get; set; }

        /// <summary>
        /// Carries the nullable timeadj as text; null or empty text reads back as null, while other
        /// text must parse as an invariant-culture double, or double.Parse throws.
        /// </summary>
        [XmlAttribute("tadj")]
        public string  __timeadj_
        {
            get
            {
                return timeadj.ToInvariant();

            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    timeadj=default(double?);
                }
                else
                {
                    timeadj = double.Parse(value, NumberFormatInfo.InvariantInfo);
                }
            }
        }

        public Quantil()
        {
        }

        public Quantil(double niveau, double value, double cvar, double? timeadj = null)
        {
            // Rounding to 15 decimals removes noise such as 1 - 0.99 = 0.010000000000000009, which
            // becomes 0.01.
            this.niveau = Math.Round(niveau, 15);
            this.value = value;
            this.cvar = cvar;
            this.timeadj = timeadj;
        }

        public Quantil(System.Xml.XmlNode xc)
        {
            // Reads the same attribute names the serializer writes.
            cvar = xc.Attributes["cvar"].ToDouble();
            timeadj= xc.Attributes["tadj"].ToNDouble();
            niveau= xc.Attributes["niveau"].ToDouble();
            value = xc.Attributes["wert"].ToDouble();
        }

        public override string ToString()
        { return String.Format("{0:0.#%}:{1}", niveau, value); }

        public bool Equals(Quantil q)
        {
            if (q == null) return false;
            if (ReferenceEquals(q, this)) return true;
            // timeadj is not compared, and GetHashCode sums the three compared values.
            return niveau.Eq(q.niveau) && value.Eq(q.value) && cvar.Eq(q.cvar);
        }

        public override bool Equals(object obj) => Equals(obj as Quantil);

        public override int GetHashCode()
        {
            return (niveau + value + cvar).GetHashCode();
        }
    }
}
