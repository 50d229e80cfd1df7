/*
 * Computes a risk-adjusted WACC. The equity cost applies only to the multi-year risk quantity, the
 * tax-adjusted debt cost applies to the rest of the capital base of CE plus purchase price, and
 * the sum is divided by that base. The constructor fixes whether pension costs enter through the
 * nested PRBV helper. The class also serves as a workflow mill and as a formula source.
 */
using System;
using System.Collections.Generic;
using Investigator;
using norlebex.UWert.Description;
using Evdavik.Fluctuation;
using Evdavik.Aggr;
using Evdavik.Services;

namespace norlebex.UWert
{
	public class WACCRisikoadjustiert : WACC, IDescription, IMill, IMath 
    {
		protected readonly double rlz;
		protected double m_Kaufpreis;
		protected WACC.PRBV m_prbvx;

		public WACCRisikoadjustiert(UnternehmenswertParameter uw)
			: base(uw)
		{
			rlz = uw.rlz;
			m_Kaufpreis = uw.kaufpreis;
            if(uw.usepensionskosten)
            {
                m_prbvx = new PRBVXRisikoadjustiertMit(m_FKK, (1.0 - uw.Steuersatz * uw.steuersatz0b), uw.pensionskostensatz, uw.kaufpreis);
            } else
            {
                m_prbvx = new PRBVXRisikoadjustiertOhne(m_FKK, (1.0 - uw.Steuersatz * uw.steuersatz0b), uw.kaufpreis);
            }
        }

        /// <summary>
        /// When |CE| is below 1e-6 the rate falls back to rlz. Example with CE 1000, price 0, risk
        /// quantity 300, EKK 10%, FKK 5%, tax 0.3 and liabilities 500: the debt part is 0.05 *
        /// (1000 - 300 - 150) = 27.5, so wacc = (30 + 27.5) / 1000 = 5.75%.
        /// </summary>
        public override double wacc(IWACCParameter w)
        {
            if (Math.Abs(w.CE) < 1e-6)
            {
                return rlz;
            }
            return (w.mehrjahresrisikomenge * m_EKK.Eigenkapitalkosten(w) + m_prbvx.Compute(w)) / (w.CE+ m_Kaufpreis);
        }

        public override string TypText
		{
			get { return String.Format(" ({0})", _CentralServices.Translator(Evdavik.Central.Instance)["VC.risikoadjustiert"]); }
		}

        public void Description(DescriptionType type, List<string> content)
		{
			content.Add("((w.mehrjahresrisikomenge * base.m_EKK.Eigenkapitalkosten(w) + m_prbvx.Compute(w)) / (w.CE + m_Kaufpreis))");
        }

		/// <summary>
		/// Uses the equity-cost mill's own formula when it implements IMath, and a placeholder name
		/// otherwise.
		/// </summary>
		public string Formula(DescriptionType type, Investigator.NamedMathParameters param, Supplys supply)
		{
			string eKK = (this.m_EKK is IMath) ? ((IMath)this.m_EKK).Formula(type, param, supply) : "eigenkapitalkosten";
            string prbvx = m_prbvx != null ? ((IMath)m_prbvx).Formula(type, param, supply) : "prbvx";
			// Index {2} is filled with the risk-quantity factor
			// in the formula text.
			return String.Format("(({2} * {0} + {1}) / (w.CE + m_Kaufpreis))", eKK, prbvx, "w.mehrjahresrisikomenge");
		}

		/// <summary>
		/// The name is fixed; assignments are ignored.
		/// </summary>
		public string Name
		{
			get { return "WACCRisikoadjustiert"; }
			set { }
		}

		public void GetWorkflow(Investigator.Workflow w, Investigator.Supplys supply)
		{
			w.AddInput(new Requirement("EKK", null, ExpectedSource.PreviousCalculation));
			w.AddInput(new Requirement("Kaufpreis", typeof(double), ExpectedSource.WorkflowInput));
			w.AddInput(new Requirement("CE", typeof(double), ExpectedSource.WorkflowInput));
			w.AddInput(new Requirement("DivRisikomenge", typeof(double), ExpectedSource.PreviousCalculation) { Group = "SAQ" });

			// Nests EKKRoot so that the chosen equity-cost mill supplies the EKK input.
			w.AddMill(new EKKRoot());
			w.AddOutput(new Requirement("WACC", typeof(double), ExpectedSource.WorkflowOutput));
		}

		protected class PRBVXRisikoadjustiertOhne : PRBVXOhnePensionskosten
		{
			protected readonly double m_Kaufpreis;

			public PRBVXRisikoadjustiertOhne(IFKK fkk, double steuersatz_1_0b, double kaufpreis)
				: base(fkk, steuersatz_1_0b)
			{
				m_Kaufpreis = kaufpreis;
			}

			/// <summary>
			/// (m_steuersatz_1_0b - 1.0) equals minus the tax factor, so the tax share of the
			/// interest-bearing liabilities is taken off the debt base.
			/// </summary>
			public override double Compute(IWACCParameter w)
			{
				return m_FKK.Fremdkapitalkosten(w) * (w.CE+ m_Kaufpreis - w.mehrjahresrisikomenge + (m_steuersatz_1_0b - 1.0) * w.VerzinslicheVerbindlichkeiten);
			}
		}

		protected class PRBVXRisikoadjustiertMit : PRBVXMitPensionskosten
		{
			protected readonly double m_Kaufpreis;


			public PRBVXRisikoadjustiertMit(IFKK fkk, double steuersatz_1_0b, double pensionskostensatz, double kaufpreis)
				: base(fkk, steuersatz_1_0b, pensionskostensatz)
			{
				m_Kaufpreis = kaufpreis;
			}

			/// <summary>
			/// Pension provisions leave the debt base and are charged at the pension cost rate
			/// instead; e.g. provisions of 100 at 4% add 4.
			/// </summary>
			public override double Compute(IWACCParameter w)
			{
				return m_FKK.Fremdkapitalkosten(w) * (w.CE + m_Kaufpreis - w.pensionsrueckstellungen - w.mehrjahresrisikomenge + (m_steuersatz_1_0b - 1.0) * w.VerzinslicheVerbindlichkeiten)
					 + w.pensionsrueckstellungen * m_pensionskostensatz;
			}
		}
	}
}
