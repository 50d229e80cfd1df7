/*
 * Builds the simulation alternative for the one-year enterprise value frame. The planned annual
 * statements are copied and the secure measures are applied to them. The copy is then extended by
 * a forecast horizon of at least five years and registered as an alternative of plannings plus
 * horizon years. When growth parameters exist, each forecast year is produced as an explicit
 * successor: the growth generator supplies its growth rates and the other quotas stay fixed.
 * Without growth parameters, a single successor manager advances the sequence over the whole
 * horizon. In both cases the manager of the last year supplies the extended sequence.
 */
using System;
using System.Linq;
using norlebex.Massnahmen;
using norlebex.KreditSpiegel;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Fluctuation;
// using Evdavik.Fluctuation.Calibration;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.UWert
{
    [FrameAttribute("UWertSingle", "UWert-Einjährig")]
    public class UWertFrameSingle : UWertFrame
    {
        public override void CreateAlternativen(IDocument doc, int years, SimSetup setup)
        {
            JASuccessorManager j;
            UWDocument d = new UWDocument(doc);
            MassnahmenModification mm = doc.Get<MassnahmenModification>(MN.MASSNAHMENMODIFIKATION);
            MassnahmenModificationRestkosten mr =
                doc.Get<MassnahmenModificationRestkosten>(MN.MASSNAHMENRESTKOSTEN);
            ModificationList EK_ml = new ModificationList(Central.Instance.Translator()["SichereMassnahmen"]); //Sichere Massnahmen
            // A missing measures member or residual-cost member is simply left out of the list.
            if (mm != null) EK_ml.Add(mm);
            if (mr != null) EK_ml.Add(mr, 0, 0);
            JASequenceAlternativeManager m = new JASequenceAlternativeManager("SimCopy",
                                                                              d.Planungen, 0, setup.PrepareTemplate.TemporaryTemplate);
            // The measures are applied to the copied plan sequence before its last year seeds the
            // forecast, so the forecast continues from the modified figures.
            JASequenceExtension.Apply(EK_ml, m.Sequence);
            // Horizon length with growth data is phase one plus the larger of Dauer and phase one,
            // with a minimum of 5. For example, phase one 3 and Dauer 10 give 3+10=13, while phase
            // one 1 and Dauer 2 give max(3,5)=5. Without growth data the length is max(Dauer, 5).
            int length = d.Wachstum != null
                ? Math.Max(d.Wachstum.LaengePhase1 + Math.Max(d.UWParameter.Dauer, d.Wachstum.LaengePhase1), 5)
                : Math.Max(d.UWParameter.Dauer, 5);
            // Total length of the alternative is the planned years followed by the horizon; for
            // example, 4 plannings and a horizon of 13 give 17.
            int first = d.Planungen.Length + length;
            //Wachstum
            WachstumsParameter wp = d.Wachstum;
            ModificationContext mwp = new ModificationContext();

            if (wp != null)
            {
                Jahresabschluss jLast = m.Sequence.Last();
                WachstumsGenerator wg = new WachstumsGenerator(wp, jLast);
                j = null;
                bool calcAssumption = false;
                // The revenue and cost growth rates start as NaN and are overwritten from the
                // generator on every step before Apply, so no year is computed with them unset.
                AdvanceYear zsm = new AdvanceYear(double.NaN,
                                                   double.NaN,
                                                   wp.Ausschuettungsquote2,
                                                   d.UWParameter.fremdkapitalzins,
                                                   d.UWParameter.Steuersatz * d.UWParameter.steuersatz0,
                                                   wp.Abschreibungsquote2,
                                                   wp.Investitionsquote1,
                                                   calcAssumption,  wp.Investitionszeitpunkt1);
                // Each step chains a new successor onto the previous year, so years are built
                // strictly in order. Because the horizon is at least 5, the loop always runs and j
                // ends as the manager of the final year.
                for (int step = 0; step < length; step++)
                {
                    wg.NextYear(step);
                    zsm.UmsatzWachstumsrate = wg.UmsatzWachstumsrate;
                    zsm.KostenWachstumsrate = wg.KostenWachstumsrate;
                    jLast = new JASuccessorManager("Advance", jLast, null, 0).Successor;
                    // From the end of phase one on, total investment follows the phase-two
                    // depreciation rate (a quota of the fixed assets in the terminal value's years).
                    if (step == wp.LaengePhase1) { zsm.investitionsquoteGesamt = wp.Abschreibungsquote2; zsm.TVPeriod = true; }
                    zsm.Apply(jLast, mwp);
                    j = (JASuccessorManager)jLast.JAManager;
                }
                wg.Reset();
            }
            else
            {
                // Without growth parameters, the successor manager itself advances the last
                // planned year over the whole horizon, using the temporary template.
                j = new JASuccessorManager("SimAdvance", m.Sequence.Last(),
                                            setup.PrepareTemplate.TemporaryTemplate, length);
            }
            // The final manager extends its sequence to the full length. That sequence is combined
            // with the setup's previous periods and registered as the alternative.
            JASequenceExtension.AddAlternative(setup, first, new JANewSequence(setup.PrevPeriods, j.ExtendedSequence(first)).Sequence2);
        }
    }
}
