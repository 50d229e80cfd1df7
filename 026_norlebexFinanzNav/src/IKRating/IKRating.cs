namespace norlebex.FinanzNav.IKRating {
	using teldarel.data;
	using Evdavik;
	using Evdavik.Aggr;
	using Evdavik.Controls;
	using Evdavik.Documents;
	using Evdavik.Formatting;
	using Evdavik.Properties;
	// using Evdavik.Tags;
	using System;

	/// <summary>
	/// Glieder eines internen IK-Ratings
	/// </summary>
	public class IKRating {

		/// <summary>
		/// branchen
		/// </summary>
		public Branche[] branchen;

		/// <summary>
		/// branchenanpassung
		/// </summary>
		protected internal double branchenanpassung;

		/// <summary>
		/// Groessenanpassung
		/// </summary>
		public Groessenanpassung Groessenanpassung;

		/// <summary>
		/// m_branche
		/// </summary>
		private string m_branche;

		/// <summary>
		/// m_inited
		/// </summary>
		protected internal bool m_inited;

		/// <summary>
		/// Params
		/// </summary>
		protected internal Param[] Params;

		/// <summary>
		/// pd1
		/// </summary>
		public PD1 pd1;

		/// <summary>
		/// pd2
		/// </summary>
		public PD2 pd2;

		/// <summary>
		/// Score1konstante
		/// </summary>
		public double Score1konstante;

		/// <summary>
		/// stufen
		/// </summary>
		public PDStufe[] stufen;

		/// <summary>
		/// transformation
		/// </summary>
		public ScoreTransformation[] transformation;

		/// <summary>
		/// CurrencyFactor
		/// </summary>
		/// <param name="doc"></param>
		/// <returns></returns>
		protected internal double CurrencyFactor(IDocument doc) {
			// The currency label's first letter sets the scale; any other label leaves amounts
			// unscaled.
			string f = Allg.CURRENCY.Wrap(doc).Content.text();
			if (f.StartsWith("T")) return 0.001; // TEUR
			if (f.StartsWith("M")) return 0.000001; // mEUR
			return 1.0;
		}

		/// <summary>
		/// init
		/// </summary>
		protected internal void init() {
			// Params parallels transformation index for index, so each weighted score matches its
			// configured ratio.
			this.Params = new Param[this.transformation.Length];
			for (int i = 0; i < this.Params.Length; i++) {
				// Only the ratio named UVS, compared case-insensitively, gets the UVSParam
				// variant.
				if (string.Equals(this.transformation[i].kennzahl, "UVS", StringComparison.OrdinalIgnoreCase)) {
					this.Params[i] = new UVSParam(this.transformation[i]);
				} else {
					this.Params[i] = new Param(this.transformation[i]);
				}
			}
			this.m_inited = true;
		}

		/// <summary>
		/// initbranche
		/// </summary>
		public void initbranche(string branche) {
			// Reset first so an unknown or null branche gives zero adjustment instead of keeping
			// the previous one.
			this.branchenanpassung = 0.0;
			if (branche != null) {
				for (int k = 0; k < this.branchen.Length; k++) {
					// No break, so with duplicate ids the last match wins.
					if (string.Equals(branche, this.branchen[k].id, StringComparison.OrdinalIgnoreCase)) {
						this.branchenanpassung = this.branchen[k].anpassung;
					}
				}
			}
			this.m_branche = branche;
		}

		/// <summary>
		/// Rating
		/// </summary>
		/// <param name="j"></param>
		/// <returns></returns>
		public double Rating(PropertyProvider j) {
			return this.stufen[RatingStep(j)].PDAbsolut;
		}

		/// <summary>
		/// RatingStep
		/// </summary>
		/// <param name="j"></param>
		/// <returns></returns>
		protected int RatingStep(PropertyProvider j) {
			// Params is built lazily on first use and not rebuilt if transformation changes
			// afterwards.
			if (!this.m_inited) {
				this.init();
			}
			IDocument custom = (IDocument)((Jahresabschluss)j).JAManager.custom;
			string branche = (string)custom["RATNAV.RBranche"];
			// The industry lookup only runs again when the document's branche differs from the
			// cached one.
			if (!string.Equals(branche, this.m_branche, StringComparison.OrdinalIgnoreCase)) {
				this.initbranche(branche);
			}
			double num = this.Score1konstante + this.branchenanpassung;
			for (int i = 0; i < this.Params.Length; i++) {
				num += Params[i].Score1Weighted(j[Params[i].Kennzahl]);
			}
			double pd1;
			// Below pd1.grenze the first exponential curve applies, at or above it the second.
			if (num < this.pd1.grenze) {
				pd1 = Math.Exp(this.pd1.konstante1 + (this.pd1.multiplikator1 * num));
			} else {
				pd1 = Math.Exp(this.pd1.konstante2 + (this.pd1.multiplikator2 * num));
			}
			// Revenue is rescaled to base units, then divided by 1000; e.g. 5000 TEUR gives 5000 /
			// 0.001 / 1000 = 5000.
			pd1 *= 1.0 - this.Groessenanpassung.Anpassung(j["umsatz"] / this.CurrencyFactor(custom) / 1000.0);
			// A PD below the pd2 floor is raised to it only for companies whose revenue is below
			// pd2.grenze.
			if ((pd1 < this.pd2.konstante) && ((j["umsatzerloese"] / this.CurrencyFactor(custom)) < this.pd2.grenze)) {
				pd1 = pd2.konstante;
			}
			// Assumes stufen is sorted by ascending Minimum; returns the last grade whose Minimum
			// does not exceed pd1.
			for (int i = 1; i < this.stufen.Length; i++) {
				if (this.stufen[i].Minimum > pd1) {
					return i - 1;
				}
			}
			return this.stufen.Length - 1;
		}

		/// <summary>
		/// RatingStufe
		/// </summary>
		/// <param name="j"></param>
		/// <returns></returns>
		public string RatingStufe(PropertyProvider j) {
			return stufen[RatingStep(j)].stufe;
		}
	}
}
