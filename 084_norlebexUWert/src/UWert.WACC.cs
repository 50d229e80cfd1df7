/*
 * Computes a weighted average cost of capital as (equity weight × cost of equity + tax-adjusted
 * debt cost) / (equity weight + debt weight). CreateWACC picks the variant from the parameters'
 * WACCTyp. Each variant gets its equity and debt cost objects from the parameters in the base
 * constructor. Two PRBV strategies fill the debt terms: one gives the denominator weight and one
 * gives the numerator cost, each with or without pension provisions. Book-value variants use the
 * equity from the parameter object, while market variants ask a subclass for the equity value.
 * XRisikomengen holds risk amounts that are either given at once or created on first use.
 */
using System;
using System.Collections.Generic;
using Investigator;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.Sim;
// using Evdavik.SimFoundation;
using Evdavik.Properties;
using norlebex.Risiken;
using teldarel.data;
using System.Data;

namespace norlebex.UWert
{
    //wacc-formel
    public abstract class WACC
    {
        #region protected

        /// <summary>
        /// Strategy for one debt term of the formula. It is evaluated per parameter set through
        /// Compute and can describe itself for workflow and formula output.
        /// </summary>
        protected abstract class PRBV : IMill, IDescription, IMath
        {
            public string Name { get; set; }

            public abstract double Compute(IWACCParameter w);

            public abstract void Description(DescriptionType type, List<string> content);

            public abstract void GetWorkflow(Workflow w, Supplys supply);
            public abstract string Formula(DescriptionType type, NamedMathParameters param, Supplys supply);
        }

        protected class PRBVOhnePensionskosten : PRBV
        {
            /// <summary>
            /// Denominator weight: interest-bearing liabilities only.
            /// </summary>
            public override double Compute(IWACCParameter w) => w.VerzinslicheVerbindlichkeiten;

            public override void Description(DescriptionType type, List<string> content) => content.Add("VerzinslicheVerbindlichkeiten");

            public override void GetWorkflow(Workflow w, Supplys supply)
            {
            }

            public override string Formula(DescriptionType type, NamedMathParameters param, Supplys supply) => "VerzinslicheVerbindlichkeiten";
        }

        protected class PRBVXOhnePensionskosten : PRBV
        {
            /// <summary>
            /// Holds 1 − Steuersatz × steuersatz0b, as the WACC constructors pass it. Example:
            /// rates 0.3 and 1 give 0.7.
            /// </summary>
            protected readonly double m_steuersatz_1_0b;
            protected readonly IFKK m_FKK;

            public PRBVXOhnePensionskosten(IFKK fkk, double steuersatz_1_0b)
            {
                m_FKK = fkk;
                m_steuersatz_1_0b = steuersatz_1_0b;
            }

            /// <summary>
            /// Numerator term. Example: liabilities 1000 × debt cost 0.05 × 0.7 give 35.
            /// </summary>
            public override double Compute(IWACCParameter w) => w.VerzinslicheVerbindlichkeiten * m_FKK.Fremdkapitalkosten(w) * m_steuersatz_1_0b;

            public override void Description(DescriptionType type, List<string> content) => content.Add("VerzinslicheVerbindlichkeiten");

            public override void GetWorkflow(Workflow w, Supplys supply)
            {
            }

            public override string Formula(DescriptionType type, NamedMathParameters param, Supplys supply) => "w.VerzinslicheVerbindlichkeiten * this.m_FKK.Fremdkapitalkosten(w) * this.m_steuersatz_1_0b";
        }

        protected class PRBVMitPensionskosten : PRBVOhnePensionskosten
        {
            /// <summary>
            /// Adds pension provisions at full amount to the denominator weight. The empty
            /// Description replaces the base text, so this variant contributes none.
            /// </summary>
            public override double Compute(IWACCParameter w) => base.Compute(w) + w.pensionsrueckstellungen;

            public override void Description(DescriptionType type, List<string> content)
            {
            }

            public override void GetWorkflow(Workflow w, Supplys supply)
            {
            }
        }

        protected class PRBVXMitPensionskosten : PRBVXOhnePensionskosten
        {
            protected double m_pensionskostensatz;

            public PRBVXMitPensionskosten(IFKK fkk, double steuersatz_1_0b, double pensionskostensatz)
              : base(fkk, steuersatz_1_0b) => m_pensionskostensatz = pensionskostensatz;

            /// <summary>
            /// Pension provisions are costed at their own rate and tax-adjusted. Example: 200 ×
            /// 0.04 × 0.7 add 5.6 to the numerator.
            /// </summary>
            public override double Compute(IWACCParameter w) => base.Compute(w) + w.pensionsrueckstellungen * m_pensionskostensatz * m_steuersatz_1_0b;
        }

        protected IEKK m_EKK;
        protected IFKK m_FKK;
        #endregion

        /// <summary>
        /// The cost objects are taken once here. EKK can later be replaced through the property, as
        /// WACCData does with a beta-based object.
        /// </summary>
        public WACC(UnternehmenswertParameter uw)
        {
            m_FKK = uw.FKK();
            m_EKK = uw.EKK();
        }

        /// <summary>
        /// For the market type, a positive Boersenwert selects the fixed stock-market equity value;
        /// otherwise the variant built from the document, growth and phase-0 length is used. Any
        /// other WACCTyp throws.
        /// </summary>
        public static WACC CreateWACC(UWDocument doc, SimResultAlternative ms, UnternehmenswertParameter uw, WachstumsParameter w, int LaengePhase0)
        {
            switch (uw.WACCTyp)
            {
                case WACCTyp.marktorientiert:
                    return uw.Boersenwert > 0 ? (WACC)new WACCMarktorientiertMitBoersenwert(uw) : new WACCMarktorientiertOhneBoersenwert(doc, ms, uw, w, LaengePhase0);
                case WACCTyp.bilanzsumme:
                    return new WACCBilanzsumme(uw);
                case WACCTyp.risikoadjustiert:
                    return new WACCRisikoadjustiert(uw);
                case WACCTyp.zielkapitalstruktur:
                    return new WACCZielkapitalstruktur(uw);
                default:
                    throw new InvalidConstraintException("WACCType < 0 or > 3");
            }
        }

        public static WACC CreateWACC(UWDocument doc, int mix, UnternehmenswertParameter uw, WachstumsParameter w, int LaengePhase0)
        {
            // Builds the simulated alternative for the mix first, then delegates to the other
            // factory.
            SimResultAlternative ms = MassnahmeSimulation.Create(doc, mix);
            return CreateWACC(doc, ms, uw, w, LaengePhase0);
        }

        public IEKK EKK
        {
            get => m_EKK;
            set => m_EKK = value;
        }

        public abstract double wacc(IWACCParameter w);

        public abstract string TypText { get; }
    }

    /// <summary>
    /// Lazy holder. The second constructor defers creating the risk amounts until EKB is first
    /// read, then caches the result.
    /// </summary>
    public sealed class XRisikomengen
    {
        private Risikomengen mengen;
        private readonly Func<Risikomengen> creator;

        public XRisikomengen(Risikomengen mengen)
        {
            this.mengen = mengen;
        }
        public XRisikomengen(Func<Risikomengen> creator)
        {
            this.creator = creator;
        }

        public Risikomengen EKB => mengen ?? (mengen = creator());
    }

    /// <summary>
    /// Variant using book values: the equity weight is the parameter's eigenkapital.
    /// </summary>
    public class WACCBilanzsumme : WACC, IDescription, IMill
    {
        private PRBV m_prbv;
        private PRBV m_prbvx;

        public WACCBilanzsumme(UnternehmenswertParameter uw)
          : base(uw)
        {
            // Both terms switch together, so the numerator and denominator always treat pension
            // provisions the same way.
            if (uw.usepensionskosten)
            {
                m_prbv = new PRBVMitPensionskosten();
                m_prbvx = new PRBVXMitPensionskosten(m_FKK, 1 - uw.Steuersatz * uw.steuersatz0b, uw.pensionskostensatz);
            }
            else
            {
                m_prbv = new PRBVOhnePensionskosten();
                m_prbvx = new PRBVXOhnePensionskosten(m_FKK, 1 - uw.Steuersatz * uw.steuersatz0b);
            }
        }

        /// <summary>
        /// Example: equity 500 at 0.10, debt 1000 with numerator term 35 give (50 + 35) / 1500 ≈
        /// 0.0567.
        /// </summary>
        public override double wacc(IWACCParameter w) => (w.eigenkapital * m_EKK.Eigenkapitalkosten(w) + m_prbvx.Compute(w)) / (w.eigenkapital + m_prbv.Compute(w));

        /// <summary>
        /// The type label is translated at call time and wrapped in parentheses with a leading
        /// space.
        /// </summary>
        public override string TypText => string.Format(" ({0})", Central.Instance.Translator()["VC.ZuBilanzwerten"]);

        void IDescription.Description(DescriptionType type, List<string> content)
        {
            if (type.HasFlag(DescriptionType.Formula))
                content.Add("(((w.eigenkapital * base.m_EKK.Eigenkapitalkosten(w)) + base.prbvx(w)) / (w.eigenkapital + base.prbv(w)))");
            else
                content.Add("WACCBilanzsumme");
        }

        /// <summary>
        /// The name is fixed; assignments through the interface are ignored.
        /// </summary>
        string IMill.Name
        {
            get => "WACC-Bilanzsumme";
            set { }
        }

        /// <summary>
        /// Declares WACC as the output, with equity and cost of equity as inputs for the workflow
        /// graph.
        /// </summary>
        void IMill.GetWorkflow(Workflow w, Supplys supply)
        {
            w.AddOutput("WACC");
            w.AddInput("Eigenkapital");
            w.AddInput("Eigenkapitalkosten");
        }
    }

    /// <summary>
    /// Same debt terms as the book-value variant, but the equity weight comes from the abstract
    /// Eigenkapitalwert.
    /// </summary>
    public abstract class WACCMarktorientiert : WACC, IDescription, IMill
    {
        private PRBV m_prbv;
        private PRBV m_prbvx;

        public WACCMarktorientiert(UnternehmenswertParameter uw)
          : base(uw)
        {
            if (uw.usepensionskosten)
            {
                m_prbv = new PRBVMitPensionskosten();
                m_prbvx = new PRBVXMitPensionskosten(m_FKK, 1 - uw.Steuersatz * uw.steuersatz0b, uw.pensionskostensatz);
            }
            else
            {
                m_prbv = new PRBVOhnePensionskosten();
                m_prbvx = new PRBVXOhnePensionskosten(m_FKK, 1 - uw.Steuersatz * uw.steuersatz0b);
            }
        }

        public override double wacc(IWACCParameter w)
        {
            // The equity value is read once, so both the numerator and the denominator use the
            // same figure.
            double ekw = Eigenkapitalwert(w);
            return (ekw * m_EKK.Eigenkapitalkosten(w) + m_prbvx.Compute(w)) / (ekw + m_prbv.Compute(w));
        }

        public abstract double Eigenkapitalwert(IWACCParameter w);

        public override string TypText => string.Format(" ({0})", Central.Instance.Translator()["VC.ZuMarktwerten"]);

        void IDescription.Description(DescriptionType type, List<string> content)
        {
            if (type.HasFlag(DescriptionType.Formula))
                content.Add("(((ekw * base.m_EKK.Eigenkapitalkosten(w)) + base.prbvx(w)) / (ekw + base.prbv(w)))");
            else
                content.Add("WACCMarktorientiert");
        }

        string IMill.Name
        {
            get => "WACC-Marktorientiert";
            set { }
        }

        void IMill.GetWorkflow(Workflow w, Supplys supply)
        {
            w.AddOutput("WACC");
            w.AddInput("Eigenkapitalwert");
            w.AddInput("Eigenkapitalkosten");
        }
    }

    /// <summary>
    /// Market variant whose equity value is a stored number rather than one derived per parameter
    /// set.
    /// </summary>
    public class WACCMarktorientiertMitBoersenwert : WACCMarktorientiert
    {
        protected double m_boersenwert;

        public WACCMarktorientiertMitBoersenwert(UnternehmenswertParameter uw) : base(uw) => m_boersenwert = uw.Boersenwert;

        /// <summary>
        /// Lets a caller supply the equity value instead of the parameters' Boersenwert.
        /// </summary>
        public WACCMarktorientiertMitBoersenwert(UnternehmenswertParameter uw, double Eigenkapitalwert) : base(uw) => m_boersenwert = Eigenkapitalwert;

        /// <summary>
        /// Changes the stored equity value; later wacc calls use the new figure.
        /// </summary>
        public void SetBoersenwert(double wert) => m_boersenwert = wert;

        public override double Eigenkapitalwert(IWACCParameter w) => m_boersenwert;
    }
}
