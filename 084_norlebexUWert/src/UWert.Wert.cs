using Investigator;
using Evdavik.Documents;
// using Evdavik.Xml;
using norlebex.Risikofaktor;
// using norlebex.UProfil.Data;
using teldarel.data;
using System.Xml.Serialization;

namespace norlebex.UWert
{
    /// <summary>
    /// Discounts with a per-period WACC array that is filled from the simulation results for each
    /// year.
    /// </summary>
    public class UWWACCEntity : UWRisikozuschlag
    {
        #region private and protected fields

        //verwendeter Diskontsatz
        private DiskontWACC m_diskont = null;

        //WACC,
        protected double[] m_wacc;

        //Textualisierung des WaccTyps
        protected string m_waccTypText;
        #endregion

        /// <summary>
        /// Konstruktor mit automatischer Erzeugung eines Wacc-Objektes auf Basis des im doc uebergebenen uw.wACCTyp
        /// </summary>
        public UWWACCEntity(UWDocument doc, SimResultAlternative ms) : this(doc, ms, norlebex.UWert.WACC.CreateWACC(doc, ms, doc.UWParameter, doc.Wachstum, doc.Planungen.Length))
        {
        }

        /// <summary>
        /// Konstruktor mit Übergabe des Wacc-Objektes
        /// </summary>
        public UWWACCEntity(UWDocument doc, SimResultAlternative ms, WACC wacc) : base(doc, ms) => ReplaceWACC(wacc, ms);

        public override IDiskont Diskontsatz() => m_diskont;


        /// <summary>
        /// zugehöriger WACC für Periode index
        /// </summary>
        /// <param name="index">Periode 0...</param>
        public double WACC(int index) => m_wacc[index];

        /// <summary>
        /// Übergibt dem Unternehmenswert ein neues Wacc-Objekt zur Berechnung der Diskontierungsfaktoren
        /// </summary>
        public void ReplaceWACC(WACC wacc, SimResultAlternative ms)
        {
            // One entry for every period across phase 0, phase 1 and phase 2. Indices outside this
            // range throw in WACC(int).
            m_wacc = new double[LaengePhase0 + w.LaengePhase1 + ms.Lengths.phase2];

            for (int i = 0; i < m_wacc.Length; ++i)
            {
                WACCParamPerSimYear p = new WACCParamPerSimYear(ms, m_ekb, i);
                // The WACC is evaluated per simulated year with that year's parameters.
                m_wacc[i] = wacc.wacc(p);
            }
            m_waccTypText = wacc.TypText;
            // The discounter captures this array and the interest correction. A replaced WACC
            // therefore takes effect only through this method.
            m_diskont = new DiskontWACC(m_wacc, u.ZinskorrekturWACC);
        }

        public override void GetWorkflow(Workflow w, Supplys supply)
        {
            w.AddInput(new Requirement("WACC", null, ExpectedSource.AllLike));
            // Works on a copy of the document, so building the workflow does not touch the
            // document in use.
            UWDocument doc = new UWDocument(m_doc);
            w.AddMill(norlebex.UWert.WACC.CreateWACC(doc, m_sra, doc.UWParameter, doc.Wachstum, doc.Planungen.Length) as IMill);
            w.AddMill(new DivRisikomenge(u, m_doc));
            w.AddOutput(new Requirement("Unternehmenswert", typeof(double), ExpectedSource.Requirement));
        }
    }
}
