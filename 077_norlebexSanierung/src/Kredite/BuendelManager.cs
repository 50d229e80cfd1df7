/*
 * Collects credit instruments for one planning mix and for display grouping, reading both the
 * regular credit inventory and the separate restructuring credit inventory from the document.
 * InstrumenteToMix and Lines read the two inventories on every call and keep no state between
 * calls. Both handle regular credits per instrument but restructuring credits as whole credits.
 * The node creates one manager and pushes its Lines result into a form shared by all node
 * instances.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using norlebex.KreditSpiegel;
// using norlebex.KreditSpiegel.Renders;
// using norlebex.Sanierung.Massnahmen;
using Evdavik.Aggr;
// using Evdavik.Aggr._Browsable;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.DropZone;
// using Evdavik.Element;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Sim;
using teldarel.common;
using teldarel.data;
using teldarel.MJPlanung;
// using norlebex.Sanierung.Util;


namespace norlebex.Sanierung.Kredite
{
    public class SaniBuendelManager : BuendelManager
    {

        public override InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc)
        {
            InstrumentenBuendel.Mix buendel = new InstrumentenBuendel.Mix(mix);
            Kreditinventar kredite = doc.Get<Kreditinventar>(KS.Kredite);
            Kreditinventar saniKredite = doc.Get<Kreditinventar>(SK.SaniKredite);
            foreach (BaseKredit k in kredite.kredite)
            {
                if (k.Instrumente.Length != 0)
                {
                    foreach (BaseInstrument i in k.Instrumente)
                    {
                        // Only instruments that report themselves in this mix index are added, so
                        // one credit can contribute some of its instruments and not others.
                        if (i.IsIndexInMix(mix))
                        {
                            buendel.Add(k, i);
                        }
                    }
                }
            }

            foreach (BaseKredit k in saniKredite.kredite)
            {
                // Restructuring credits are tested as a whole against the mix built from the
                // index, and they are added together with their inventory rather than per
                // instrument.
                if (k.IsInMix(MMix.FromIndex(mix)))
                {
                    buendel.Add(saniKredite, k);
                }
            }

            return buendel;
        }

        /// <summary>
        /// Runs lazily as an iterator, so the document is read only when the caller enumerates. The
        /// restructuring group always comes after all regular groups.
        /// </summary>
        public override System.Collections.Generic.IEnumerable<InstrumentGroup> Lines(IReadonlyDoc doc)
        {
            KreditDoc kd = new KreditDoc(doc);
            Kreditinventar kit = doc.Get<Kreditinventar>(KS.Kredite);
            ZinsParam zp = kd.ZinsParam();

            DateTime date = zp.Bilanzintervalle[0].anfang;

            foreach (BaseKredit instrument in kit.kredite)
            {
                if (instrument.Instrumente.Length != 0)
                {
                    InstrumentGroup grouped = new InstrumentGroup(instrument.bezeichnung);
                    foreach (BaseInstrument i in instrument.Instrumente)
                    {
                        // An instrument is listed only if it starts no earlier than its credit and
                        // no earlier than the first balance interval. One that starts after its
                        // credit but before that interval is dropped.
                        if ((DateTime.Compare(i._Anfang, instrument.anfang) >= 0) &&
                            (DateTime.Compare(i._Anfang, date) >= 0))
                            grouped.Add(new InstrumentGroupMember(i, i.Bezeichnung, false));
                    }

                    // A credit whose instruments were all filtered out yields no group, so the
                    // form never gets an empty group.
                    if (grouped.members.Length != 0)
                    {
                        yield return grouped;
                    }
                }
            }

            InstrumentGroup sanigrouped = new InstrumentGroup("Sanierungskredite",
                doc.Get<Kreditinventar>(SK.SaniKredite).kredite.Select(k => new InstrumentGroupMember(k, k.bezeichnung, false)));
            

            // The restructuring group is emitted only when the restructuring inventory holds at
            // least one credit.
            if (sanigrouped.members.Length != 0)
            {
                yield return sanigrouped;
            }
        }
    }

    [NodeAttribute("SaniBuendelmanager", "BuendelManager (Sanierung)")]
    public class SaniBuendelManagerNode : FormNode
    {
        protected SaniBuendelManager m_bm;

        /// <summary>
        /// Static, so every node instance shares one form, created on the first control() call.
        /// ToForm dereferences it, so control() must have run before ToForm.
        /// </summary>
        protected static FormBuendel m_form;

        public SaniBuendelManagerNode()
        {
            m_bm = new SaniBuendelManager();
        }

        public override System.Windows.Forms.Control control()
        {
            return m_form ?? (m_form = new FormBuendel()
            {
                NumAlternatives = 2,
                FirstAlternative = 0,
                DisabledColumns = new int[] { 0 }
            });
        }

        public override void ToForm()
        {
            base.ToForm();
            // Lines is enumerated by SetData, so the document is read at this point and not
            // earlier.
            m_form.SetData(m_bm.Lines(m_document));
        }
    }
}
