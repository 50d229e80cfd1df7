/*
 * Lets the annual-statement result calculation switch to a split loop. The constructor takes the
 * number of plannings plus the first growth phase, maps it through RealRepresentativePeriod, and
 * enables the split only when the resulting year is positive and detailed calculation is
 * requested. CreateLoop then hands the stored parameters to a SplittedLoop, or falls back to the
 * base loop. DummySource is a value source that always yields NaN and claims no positions.
 */
using norlebex.Risikofaktor;
using norlebex.Massnahmen;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Fluctuation;
// using Evdavik.Fluctuation.Calibration;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.UWert
{
    public class UWertSplitted : ACJahresabschluss
    {
        private readonly int m_SplitYear;
        private readonly bool m_enabled;
        private readonly UnternehmenswertParameter u;
        private readonly IResultFrame frame;
        private readonly SimPrepareTemplate preparetemplate;

        public UWertSplitted(SimSetup setup, IResultFrame frame) : base(setup)
        {
            UWDocument d = new UWDocument(setup.Context.Get<Evdavik.Documents.IDocument>(Ctx.Document));
            // Growth parameters must be present, since d.Wachstum is dereferenced directly; for
            // example, 4 plannings and phase one of 3 give splitfrom 7.
            int splitfrom = d.Planungen.Length + d.Wachstum.LaengePhase1;
            m_SplitYear = d.UWParameter.RealRepresentativePeriod(splitfrom);
            u = d.UWParameter;
            // A split year of 0 or less, or DetailRechnung off, keeps the base loop in use.
            m_enabled = m_SplitYear > 0 && u.DetailRechnung;
            this.frame = frame;
            preparetemplate = setup.PrepareTemplate;
        }

        public override ThreadLoop CreateLoop(int threadnr, ActionParameter ap, ThreadTemplate templ)
        {
            if (m_enabled) return new SplittedLoop(
                    threadnr,ap,templ, m_SplitYear,
                    Loops,
                    m_AnzahlAlternativen,
                    (GenericPosition)u.ergebnisbezug,
                    u.Niveau,
                    frame,
                    u.Risikomass,
                    preparetemplate,
                    dfJA);
            return base.CreateLoop(threadnr, ap, templ);
        }
    }

    public class DummySource : IValueSource<double>
    {
        double IValueSource<double>.GetValue(ActionParameter param) => double.NaN;

        void IValueSource<double>.Initialize(ActionParameter param)
        {
        }

        public void Claim(EffectedPositions ep)
        {
        }

        public IValueSource<double> Clone() => new DummySource();

        string IValueSource<double>.Name => Positionen.RMSplitted;
    }
}
