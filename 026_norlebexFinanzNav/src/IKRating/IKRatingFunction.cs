namespace norlebex.FinanzNav.IKRating {
	using System;
	using Evdavik;
	using Evdavik.Algebra;
	using Evdavik.Compiler;
	using Evdavik.Documents;
	using Evdavik.Properties;
	using Evdavik.Services;

	/// <summary>
	/// IKRatingFunction
	/// </summary>
	public partial class IKRatingFunction : InitializedExternalFunction, IComplexPropertyCreator {

		/// <summary>
		/// CurrencyFactor
		/// </summary>
		protected double CurrencyFactor;

		/// <summary>
		/// umsatz
		/// </summary>
		protected IPropertyAccessor<double> i_umsatz;

		/// <summary>
		/// umsatzerloese
		/// </summary>
		protected IPropertyAccessor<double> i_umsatzerloese;

		/// <summary>
		/// kennzahlen
		/// </summary>
		protected IPropertyAccessor<double>[] kennzahlen;

		/// <summary>
		/// m_ik
		/// </summary>
		protected IKRating m_ik;

		/// <summary>
		/// m_k1
		/// </summary>
		protected double m_k1;

		/// <summary>
		/// m_k2
		/// </summary>
		protected double m_k2;

		/// <summary>
		/// m_klength
		/// </summary>
		protected int m_klength;

		/// <summary>
		/// m_m1
		/// </summary>
		protected double m_m1;

		/// <summary>
		/// m_m2
		/// </summary>
		protected double m_m2;

		/// <summary>
		/// m_params
		/// </summary>
		protected Param[] m_params;

		/// <summary>
		/// m_pd1grenze
		/// </summary>
		protected double m_pd1grenze;

		/// <summary>
		/// m_pd2grenze
		/// </summary>
		protected double m_pd2grenze;

		/// <summary>
		/// m_pd2konstante
		/// </summary>
		protected double m_pd2konstante;

		/// <summary>
		/// m_score1
		/// </summary>
		protected double m_score1;

		/// <summary>
		/// m_slength
		/// </summary>
		protected int m_slength;

		/// <summary>
		/// m_stufen
		/// </summary>
		protected PDStufe[] m_stufen;

		/// <summary>
		/// IsIndependent
		/// </summary>
		public bool IsIndependent {
			get {
				return false;
			}
		}

		/// <summary>
		/// IKRatingFunction
		/// </summary>
		/// <param name="ik"></param>
		public IKRatingFunction(IKRating ik) {
			this.m_ik = ik;
		}

		/// <summary>
		/// ExternalFunction
		/// </summary>
		/// <param name="j"></param>
		/// <returns></returns>
		double InitializedExternalFunction.ExternalFunction(PropertyProvider j) {
			return m_stufen[RatingStep(j)].PDAbsolut;
		}

		/// <summary>
		/// Initialize
		/// </summary>
		/// <param name="t"></param>
		void InitializedExternalFunction.Initialize(ProviderTemplate t) {
			// Without a current document nothing is cached, and a later RatingStep would fail on
			// the unset arrays.
			IDocument document = _DocumentsExtension.CurrentDocumentInformation(Central.Instance).Document;
			if (document != null) {
				if (!m_ik.m_inited) {
					m_ik.init();
				}
				this.CurrencyFactor = m_ik.CurrencyFactor(document);
				// Industry and currency are fixed here from the document; unlike
				// IKRating.RatingStep they are not rechecked per call.
				m_ik.initbranche((string)document["RATNAV.RBranche"]);
				this.kennzahlen = new IPropertyAccessor<double>[m_ik.Params.Length];
				for (int i = 0; i < m_ik.Params.Length; i++) {
					// Accessors are resolved once against the template so evaluation avoids
					// looking ratios up by name.
					this.kennzahlen[i] = t.SafeAccessorOf<double>(this.m_ik.Params[i].Kennzahl);
				}
				this.m_params = m_ik.Params;
				// Stored as the last index, so loops use <= rather than <.
				this.m_klength = kennzahlen.Length - 1;
				this.m_stufen = m_ik.stufen;
				this.m_slength = m_stufen.Length - 1;
				this.i_umsatz = t.SafeAccessorOf<double>("umsatz");
				this.i_umsatzerloese = t.SafeAccessorOf<double>("umsatzerloese");
				// Precomputed because the industry adjustment is fixed for this instance after
				// Initialize.
				this.m_score1 = m_ik.Score1konstante + m_ik.branchenanpassung;
				this.m_pd1grenze = m_ik.pd1.grenze;
				this.m_pd2grenze = m_ik.pd2.grenze;
				this.m_pd2konstante = m_ik.pd2.konstante;
				this.m_k1 = m_ik.pd1.konstante1;
				this.m_k2 = m_ik.pd1.konstante2;
				this.m_m1 = m_ik.pd1.multiplikator1;
				this.m_m2 = m_ik.pd1.multiplikator2;
			}
		}

		/// <summary>
		/// Clone
		/// </summary>
		/// <returns></returns>
		InitializedExternalFunction InitializedExternalFunction.Clone() {
			// The clone shares the same IKRating but must be initialized again before use.
			return new IKRatingFunction(m_ik);
		}

		/// <summary>
		/// DependsFrom
		/// </summary>
		/// <returns></returns>
		public Dependency[] DependsFrom() {
			return null;
		}

		/// <summary>
		/// IsConst
		/// </summary>
		/// <returns></returns>
		public PropertyValueTemplate.ConstResult IsConst() {
			return PropertyValueTemplate.ConstResult.Independent;
		}

		/// <summary>
		/// RatingStep
		/// </summary>
		/// <param name="j"></param>
		/// <returns></returns>
		protected int RatingStep(PropertyProvider j) {
			// Must stay in step with IKRating.RatingStep; only the data access differs.
			double num = m_score1;
			for (int i = 0; i <= m_klength; i++) {
				num += m_params[i].Score1Weighted(j[kennzahlen[i]]);
			}
			double pd1;
			if (num < this.m_pd1grenze) {
				pd1 = Math.Exp(this.m_k1 + (this.m_m1 * num));
			} else {
				pd1 = Math.Exp(this.m_k2 + (this.m_m2 * num));
			}
			// Same scaling as IKRating: revenue to base units, then divided by 1000.
			pd1 *= 1.0 - this.m_ik.Groessenanpassung.Anpassung(j[i_umsatz] / this.CurrencyFactor / 1000.0);
			if ((pd1 < this.m_pd2konstante) && ((j[i_umsatzerloese] / this.CurrencyFactor) < this.m_pd2grenze)) {
				pd1 = this.m_pd2konstante;
			}
			// With a single grade the loop does not run and grade 0 is returned.
			for (int i = 1; i <= this.m_slength; i++) {
				if (this.m_stufen[i].Minimum > pd1) {
					return i - 1;
				}
			}
			return this.m_slength;
		}
	}
}
