/*
 * Holds the figures of a beta analysis for one document and mix. SetDocument stores the inputs and
 * runs Update, and each of the setters for MultGL, MultJahr and UWertMethode runs it again. Update
 * values the company with the chosen method and searches for the equity beta at which the CAPM
 * value matches that result. It then derives a multiple from a chosen balance position and raises
 * ContentChanged. The read-only properties return these cached results or read the document
 * directly.
 */
using System.Text;
using System.Xml.Serialization;
using Evdavik.Aggr;
using Evdavik.Documents;
using norlebex.Risiken;
// using norlebex.UProfil.Data;
using teldarel.data;

namespace norlebex.UWert
{
    public class WACCData
    {
        public delegate void ContentChangedEventHandler();

        private UWertCAPM capm;
        private EKKBeta ekk;
        private EKKResult ekkp;
        private string m_betavalue;
        protected UWDocument m_doc;
        private int m_mix;
        private Bemessungsgrundlage m_MultGL;
        private int m_MultJahr;
        private double m_multvalue;
        private string m_output;
        private string m_tv;
        protected Unternehmenswertmodell m_uw;
        private UWMethod m_UWertMethode;
        private double m_uwertmult;
        private double m_uwertSim;
        protected WACCParamPerSimYear m_wpy;
        private string mult;
        private string param;
        private double uwert;
        private WACC wacc;

        public event ContentChangedEventHandler ContentChanged;

        /// <summary>
        /// Until SetDocument is called, Update returns at once, so the setters only store their
        /// values.
        /// </summary>
        public WACCData() { }
        public void Refresh() => Update();

        public void SetDocument(UWDocument doc, int mix)
        {
            m_doc = doc;
            m_mix = mix;
            // The model is built before Update runs, because Update reads its simulated
            // alternative, result reference and parameters.
            m_uw = new Unternehmenswertmodell(m_doc, mix, new Lengths(doc));

            // The risk amounts are only created when their EKB is first read.
            XRisikomengen ar = new XRisikomengen(() => new Risikomengen(doc, doc.SimResultAlternative(mix), false));

            m_wpy = new WACCParamPerSimYear(doc.SimResultAlternative(mix), ar);
            Update();
        }

        protected void Update()
        {
            if (m_doc == null)
                return;
            // Placeholder text that stays unless the chosen method's branch replaces it.
            param = "---------";
            mult = param;
            ekkp = new EKKResult(m_uw.ms, 0);
            // Only three methods are handled; for any other, uwert and m_tv keep their previous
            // values.
            switch (UWertMethode)
            {
                case UWMethod.Risikozuschlag:
                    UWRisikozuschlag uwRisikozuschlag = UWRisikozuschlag.Create(m_doc, m_uw.ms);
                    uwert = uwRisikozuschlag.Unternehmenswert();
                    if (!m_uw.Ergebnisbezug.OhneNBV)
                        param = string.Format("EKKZ={0:#,##0.##%}", m_uw.u.EKKZ(m_doc.doc, ekkp));
                    else
                        param = string.Format("WACC={0:#,##0.##%}", m_uw.WACC(0));
                    m_tv = ((Evdavik.Formatting.INumberFormat<double>)m_doc.Currency).Format(uwRisikozuschlag.Unternehmenswert2(), false);
                    break;
                case UWMethod.SAQ:
                    UWSEQ uwsqe = new UWSEQ(m_doc, m_uw.ms);
                    uwert = uwsqe.Unternehmenswert();
                    m_tv = ((Evdavik.Formatting.INumberFormat<double>)m_doc.Currency).Format(uwsqe.Unternehmenswert2(), false);
                    break;
                case UWMethod.Exitpreis:
                    UWEndwert puwEndWert = new UWEndwert(m_doc, m_uw.ms.Alternative);
                    uwert = puwEndWert.Unternehmenswert();
                    // the mean of the multiple's triangle (min, plan, max), from which the run draws it
                    mult = string.Format("{0:#,##0.##}", (m_uw.u.Endwert.FaktorMin + m_uw.u.Endwert.FaktorPlan + m_uw.u.Endwert.FaktorMax) / 3);
                    m_tv = "---------";
                    break;
            }
            m_uwertSim = uwert;

            // The beta-based cost of equity starts without a found beta; the search below sets it.
            ekk = new EKKBeta(m_doc.UWParameter.rlz, m_doc.UWParameter.RenditeMarktportfolio);
            // Without net bank debt, the CAPM works on the cost of equity directly. Otherwise the
            // WACC gets this beta-based EKK, so changing beta changes the WACC.
            if (m_uw.Ergebnisbezug.OhneNBV)
            {
                capm = new UWertCAPMEKKZ();
                wacc = null;
            }
            else
            {
                wacc = WACC.CreateWACC(m_doc, m_mix, m_uw.u, m_uw.w, m_doc.Planungen.Length);
                wacc.EKK = ekk;
                capm = new UWertCAPMWACC(wacc, m_wpy, m_uw.u.ZinskorrekturWACC);
            }

            // One after-tax payment for each index from 0 to BeginPhase2 inclusive. Example:
            // BeginPhase2 of 5 gives six values.
            double[] XZQuest = new double[m_uw.ms.Lengths.BeginPhase2 + 1];
            for (int index = 0; index <= m_uw.ms.Lengths.BeginPhase2; ++index)
                XZQuest[index] = m_uw.Ergebnisbezug.ZahlungNachSteuer(index);
            capm.InitializeOnce(m_uw.ms.Lengths, XZQuest, m_uw.w.WachstumsrateUmsatz2, 
                m_uw.Ergebnisbezug.OhneNBV ? 0 :  m_doc.ist_nettobankverbindlichkeiten);
            StringBuilder stringBuilder = new StringBuilder();
            // The lower bound is the beta at which rlz + β·(market − rlz) is zero. Example: 0.03
            // and 0.08 give −0.6. The search log goes into stringBuilder and is exposed through
            // Output.
            double dBeta = ZielwertSuche.FindFallend(-m_uw.u.rlz / (m_uw.u.RenditeMarktportfolio - m_uw.u.rlz), 100.0, 10, (ZielwertSuche.IVariable)ekk, (ZielwertSuche.ICompute)capm, uwert, stringBuilder);
            stringBuilder.AppendFormat("Result: Beta= {0} \r\n", dBeta);
            m_output = stringBuilder.ToString();
            // The found beta is stored, so EKKBeta, BetaWACCValue and UWertCAPM later use it.
            ekk.EquityBeta = dBeta;
            m_betavalue = string.Format("Beta={0:0.00}", dBeta);
            Jahresabschluss jahresabschluss;
            // MultJahr 0 selects the last actual statement; any other value selects the first plan
            // year.
            if (MultJahr == 0)
                jahresabschluss = m_doc.Jahresabschluesse.letzter();
            else
                jahresabschluss = m_doc.Planungen[0];
            double unternehmenswert = uwert;
            // With no base position chosen, MultValue and UWertMult keep their previous values.
            // Example: value 900 plus net bank debt 100 over a base of 50 gives the multiple 20.
            if (MultGL != null)
            {
                if (!MultGL.OhneNBV)
                    unternehmenswert += jahresabschluss["nettobankverbindlichkeiten"];
                unternehmenswert /= jahresabschluss[(string)MultGL.member];
                m_multvalue = unternehmenswert;
                unternehmenswert *= jahresabschluss[(string)MultGL.member];
                if (!MultGL.OhneNBV)
                    unternehmenswert -= jahresabschluss["nettobankverbindlichkeiten"];
                m_uwertmult = unternehmenswert;
            }
            if (ContentChanged != null)
                ContentChanged();
        }

        public string BetaValue => m_betavalue;
        public string BetaWACCValue
        {
            get
            {
                if (m_uw.Ergebnisbezug.OhneNBV)
                    return string.Format("EKKZ={0:0.00}", ekk.Eigenkapitalkosten(null));
                else
                    return string.Format("WACC={0:0.00%}", wacc.wacc(m_wpy));
            }
        }
        /// <summary>
        /// Needs a mode with net bank debt, since Update leaves wacc null otherwise.
        /// </summary>
        public double DiskontFaktRisikoAdjust => 1.0 + wacc.wacc(m_wpy);
        public double EKKBeta => ekk.Eigenkapitalkosten(null);

        public double EKKZ => m_uw.u.EKKZ(m_doc.doc, ekkp);

        public double ErfolgIst
        {
            get
            {
                // The marker "n.def." yields NaN instead of a lookup.
                if (Erfolgsposition == "n.def.")
                    return double.NaN;
                else
                    return m_doc.Jahresabschluesse.letzter()[Erfolgsposition];
            }
        }
        public string Erfolgsposition
        {
            get
            {
                // Both cash-flow methods use the result reference; the exit-price method uses the
                // terminal-value position.
                if (UWertMethode == UWMethod.Risikozuschlag || UWertMethode == UWMethod.SAQ)
                    return m_uw.u.ergebnisbezug;
                else
                    return m_uw.u.Endwert.Position;
            }
        }
        /// <summary>
        /// For the exit-price method, returns the simulated mean of the terminal-value position at
        /// the start of phase 2. It gives NaN when there is no simulation or no result.
        /// </summary>
        public double ErfolgTV1
        {
            get
            {
                if (UWertMethode == UWMethod.Risikozuschlag || UWertMethode == UWMethod.SAQ)
                    return ErfolgTV2;
                if (m_doc.Sim != null)
                {
                    Evdavik.Sim.Result result = m_doc.Sim.Result[m_uw.u.Endwert.Position, m_uw.ms.Lengths.BeginPhase2, m_uw.ms.Alternative];
                    if (result != null)
                        return ((Evdavik.DropZone.Summary)result).mw;
                }
                return double.NaN;
            }
        }
        public double ErfolgTV2
        {
            get
            {
                if (m_doc.Sim != null)
                {
                    Evdavik.Sim.Result result = m_doc.Sim.Result[m_uw.u.ergebnisbezug, m_uw.ms.Lengths.BeginPhase2, m_uw.ms.Alternative];
                    if (result != null)
                        return ((Evdavik.DropZone.Summary)result).mw;
                }
                return double.NaN;
            }
        }
        /// <summary>
        /// Requires MultGL to be set and uses the same year choice as Update.
        /// </summary>
        public double ErfolgTV3
        {
            get
            {
                if (MultJahr == 0)
                    return m_doc.Jahresabschluesse.letzter()[(string)MultGL.member];
                else
                    return m_doc.Planungen[0][(string)MultGL.member];
            }
        }
        public string LabelMult => mult;
        public string LabelParam => param;
        public Bemessungsgrundlage MultGL
        {
            get
            {
                return m_MultGL;
            }
            set
            {
                // Each of these setters recomputes everything through Update.
                m_MultGL = value;
                Update();
            }
        }
        public double MultiplikatorIst => m_doc.Jahresabschluesse.letzter()[(string)MultGL.member];
        public int MultJahr
        {
            get
            {
                return m_MultJahr;
            }
            set
            {
                m_MultJahr = value;
                Update();
            }
        }
        public double MultValue => m_multvalue;

        public string Output => m_output;
        public double Risikohoehe => m_uw.ekb.MehrjahresRisikomenge(0);
        public RisikomassTyp Risikomass => m_uw.u.Risikomass;

        public string Risikoposition => m_uw.u.risikobezug;

        public double RLZ => m_uw.u.rlz;
        public string TV => m_tv;
        public double TVCAPM => capm.TV();
        /// <summary>
        /// Evaluates the CAPM value at the beta currently stored in ekk.
        /// </summary>
        public double UWertCAPM => ((ZielwertSuche.ICompute)capm).ComputeTarget((ZielwertSuche.IVariable)ekk);

        /// <summary>
        /// Serialized under the element name UWMethod.
        /// </summary>
        [XmlElement("UWMethod")]
        public UWMethod UWertMethode
        {
            get
            {
                return m_UWertMethode;
            }
            set
            {
                m_UWertMethode = value;
                Update();
            }
        }

        public double UWertMult => m_uwertmult;

        public double UWertSim => m_uwertSim;
    }
}
