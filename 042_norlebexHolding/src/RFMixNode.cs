/*
 * Node that presents the holding's risk-factor mixing in an RFMixControl. OnSetDocument must run
 * before ToForm: it creates the control, wraps the holding data and picks the alternative naming,
 * falling back to the default. ToForm loads the affiliate documents, appends the holding document
 * as the last source and groups factors by label. Each affiliate gets one member per
 * system-defined factor and one per user-defined factor. A member's options list the factor
 * references it may draw from. The groups, source names, ids (with 0 for the holding document) and
 * the holding's current selection are then passed to the control.
 */
using norlebex.Jitter;
using norlebex.Risikofaktor;
using Evdavik.Aggr;
// using Evdavik.Annotations;
using Evdavik.Documents;
// using Evdavik.Dynamics.Mix;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Matrix;
using Evdavik.Nodes;
using Evdavik.Properties;
// using Evdavik.Scenarios.Mix;
using Evdavik.Services;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace norlebex.Holding
{
    [NodeAttribute("RFMix", "Risikofaktoren Mix")]
    public class RFMixNode : FormNode
    {
        RFMixControl m_form = null;
        SafeWrap<HoldingData> m_holding;
        Evdavik.Formatting.IAlternativeLabel m_names;

        public RFMixNode() { }


        public override Control control()
        {
            return (m_form ?? (m_form = new RFMixControl()));
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            control();
            m_holding = new SafeWrap<HoldingData>(m_document, "VC.Holding");
            m_names = (Evdavik.Formatting.IAlternativeLabel)m_document[AlternativeNamingDefault.AlternativeNamingMember];
            if (m_names == null)
                m_names = AlternativeNamingDefault.DefaultInstance();

        }

        /// <summary>
        /// Finds the group by exact name or appends a new one. System-defined and user-defined
        /// factors with the same label therefore land in the same group.
        /// </summary>
        protected RFMixGroup Group(List<RFMixGroup> list, string id)
        {
            var hit = list.FirstOrDefault(x => x.groupname == id);
            if (hit == null)
            {
                hit = new RFMixGroup(id);
                list.Add(hit);
            }
            return hit;
        }

        public override void ToForm()
        {
            var planungsportfolien = m_holding.Content.Load();
            // Sources are the affiliate documents in order plus the holding document last, so
            // index Length stands for affiliate 0.
            var sources = new List<IDocument>(planungsportfolien);
            sources.Add(m_document);
            var list = new List<RFMixGroup>();
            // Assumes portfolio r belongs to affiliates[r].
            for (var r = 0; r < planungsportfolien.Length; r++)
            {
                // systemdefined
                foreach (var rf in RFSetup.Configuration.definitions.AllSystemdefined)
                {
                    var group = Group(list, rf.label);
                    var mgm = new RFMixGroupMember
                    {
                        label = m_names.NumberToName(r, Evdavik.Formatting.FormatGrading.Standard)
                    };
                    var target = new RFRef
                    {
                        affiliate = m_holding.Content.affiliates[r].id,
                        rfid = rf.ID
                    };
                    mgm.target = target;
                    // new int[1] adds a single 0, so the options are every affiliate id plus 0 for
                    // the holding document.
                    mgm.options = m_holding.Content.affiliates.Select(x => x.id).Concat(new int[1]).Select(
                        y => new RFRef { affiliate = y, rfid = rf.ID }
                        ).ToArray();

                    group.Add(mgm);
                }

                // userdefined
                foreach (var rf in planungsportfolien[r].RFUserdefined().udfaktoren)
                {
                    var target = new RFRef
                    {
                        affiliate = m_holding.Content.affiliates[r].id,
                        rfid = rf.ID
                    };
                    // udpfaktoren verbinden
                    var mgm = new RFMixGroupMember
                    {
                        label = m_names.NumberToName(r, Evdavik.Formatting.FormatGrading.Standard),
                        userdefined = true,
                        target = target
                    };
                    var options = new List<RFRef>();
                    // The member's own factor is always the first option.
                    options.Add(target);
                    for (var k = 0; k < sources.Count; k++)
                    {
                        // Skips only the member's own document; the holding document at the last
                        // index is always searched.
                        if (r != k)
                        {
                            // Matches by label; SingleOrDefault throws if one source has two
                            // user-defined factors with that label.
                            var hit = sources[k].RFUserdefined().udfaktoren.SingleOrDefault(x => x.label == rf.label);
                            if (hit != null)
                            {
                                options.Add(new RFRef
                                {
                                    affiliate = k == sources.Count - 1 ?
                                        0 : m_holding.Content.affiliates[k].id,
                                    rfid = hit.ID
                                });
                            }

                        }
                    }
                    mgm.options = options.ToArray();
                    Group(list, rf.label).Add(mgm);
                }
            }
            m_form.SetData(list.ToArray(),
                Enumerable.Range(0, sources.Count).Select(x => m_names.NumberToName(x, Evdavik.Formatting.FormatGrading.Standard)).ToArray(),
                m_holding.Content.affiliates.Select(x => x.id).Concat(new int[] { 0 }).ToArray(),
                m_holding.Content.Risikofaktoren
                );
            base.ToForm();
        }
    }
}
