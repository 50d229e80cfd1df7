/*
 * Builds the combined credit inventory for the plan mix from several document entries. SetDocument
 * must run before Compute, because it binds the wrapped sources that Compute reads. Compute takes
 * the normal credit inventory and applies the instrument mix to it, using interest parameters
 * built from the risk factors and the plan statements. It then adds each credit of the
 * restructuring inventory that belongs to the plan mix.
 */
using Evdavik.BaseData;
using Evdavik.Documents;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.Sanierung.Kredite
{
    public class KombiKreditinventarMember : IComputedMember<Kreditinventar>
    {
        protected SafeWrap<Faktoreninventar> fi;
        protected SafeWrap<Kreditinventar> nki;
        protected SafeWrap<teldarel.data.Jahresabschluesse> plan;
        protected SafeWrap<SaniData> sd;
        protected SafeWrap<Kreditinventar> ski;
        public Kreditinventar Compute()
        {
            ZinsParam p = new ZinsParam(fi.Content, plan.Content);
            Kreditinventar result = nki.Content.ApplyInstrumenteMix(p, MMix.Plan);
            // Restructuring credits outside the plan mix are left out of the result.
            foreach (BaseKredit kredit in ski.Content.kredite)
            {
                if (kredit.IsInMix(MMix.Plan))
                {
                    result.AddKredit(kredit);
                }
            }
            return result;
        }
        public void SetDocument(IDocument doc)
        {
            sd = Sani.Data.Wrap(doc);                                           // Sanierungsdaten
            plan = JA.PLANJAHRESABSCHLUESSE.Wrap(doc);                          // Dreijahresplanung

            fi = RF.RFI.Wrap(doc);                                              // Risikofaktoren
            nki = KS.Kredite.Wrap(doc);                                         // Kreditinventar
            ski = new SafeWrap<Kreditinventar>(doc, "NORLEBEX.SaniKredite");    // Sanierungskredite
        }
    }
}
