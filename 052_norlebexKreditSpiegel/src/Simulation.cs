/*
 * KreditDoc gives typed, lazily wrapped access to a document's credit inventory, factor inventory,
 * actual and planned financial statements and dispo parameters, and turns non-dispositive credits
 * into simulation credits. For each credit, KreditInitializer precomputes per balance period the
 * remaining debt, repayments and fixed-rate interest, and collects variable-rate weights as
 * VarZinsPhase entries; empty results are dropped. KrediteNode is the tree node that shows a
 * credit inventory in a form, adds one child node per credit and follows later additions through
 * the KreditAdded event.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Data;

using Evdavik;
using Evdavik.Aggr;
using static Evdavik.Central;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Services;
using norlebex.Risikofaktor;
// using Evdavik.Summary;
// using Evdavik.SimData;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Sim;
using Evdavik.Sim.Conditions;
using Evdavik.Properties;
using RF = norlebex.Risikofaktor.RF;
using JA = teldarel.data.JA;
using teldarel.data;
// using norlebex.shdi;

namespace norlebex.KreditSpiegel
{
    public class KreditDoc
    {
        /// <summary>
        /// These wrappers start null; each property creates its wrapper on first use, caches it and
        /// returns its Content on every read.
        /// </summary>
        protected FastWrap<Object> m_dl; // double

        protected readonly IReadonlyDoc m_doc;
        protected FastWrap<DispoParameter> m_dp;
        protected FastWrap<Faktoreninventar> m_fi;
        protected FastWrap<Jahresabschluesse> m_ist;
        protected FastWrap<Kreditinventar> m_ki;
        protected FastWrap<Jahresabschluesse> m_plan;

        public KreditDoc(IReadonlyDoc doc)
        {
            m_doc = doc;
        }

        protected void AddKredit(EffectKredite ek, BaseKredit bk, List<EffectKredite.XKredit> listkredite, ZinsParam z)
        {
            var ini = new KreditInitializer(ek, bk.bezeichnung, bk.Kreditphasen, z, new KreditRelation());
            // Credits whose initializer is all zeros are not added.
            if (!ini.IsEmpty())
                listkredite.Add(ek.CreateKredit(bk, ini));
        }

        public EffectKredite.XKredit[] SimKredite(EffectKredite ek, int years, int alternative)
        {
            var Liste = new List<EffectKredite.XKredit>();
            ZinsParam z = ZinsParam(years);
            Kreditinventar KIAlt = this.kreditinventar.NichtDispoKredite;
            // Only a positive alternative applies an instrument mix, chosen by index; 0 keeps the
            // inventory as it is.
            if (alternative > 0)
                KIAlt = KIAlt.ApplyInstrumenteMix(z, MMix.FromIndex(alternative));
            // Credits whose first phase is ABS or mezzanine are skipped.
            foreach (BaseKredit bk in KIAlt.NichtDispoKredite.kredite)
                if (!(bk.Phasen[0] is PhaseABS) && !(bk.Phasen[0] is PhaseMezzanine))
                    AddKredit(ek, bk, Liste, z);
            // An empty result is returned as null, not as an empty array.
            return Liste.Count == 0 ? null : Liste.ToArray();
        }

        public EffectKredite.XKredit[] SimKredite(EffectKredite ek, int years, Kreditinventar OptionaleKredite, int alternative)
        {
            var Liste = new List<EffectKredite.XKredit>();
            ZinsParam z = ZinsParam(years);
            Kreditinventar KIAlt = this.kreditinventar.NichtDispoKredite;
            if (alternative > 0)
                KIAlt = KIAlt.ApplyInstrumenteMix(z, MMix.FromIndex(alternative));
            foreach (BaseKredit bk in KIAlt.NichtDispoKredite.kredite)
                if (!(bk.Phasen[0] is PhaseABS) && !(bk.Phasen[0] is PhaseMezzanine))
                    AddKredit(ek, bk, Liste, z);
            // Optional credits are taken without the mix, and only when IsIndexInMix accepts the
            // requested alternative.
            if (OptionaleKredite != null)
                foreach (BaseKredit bk in OptionaleKredite.NichtDispoKredite.kredite)
                    if (!(bk.Phasen[0] is PhaseABS) && !(bk.Phasen[0] is PhaseMezzanine) && bk.IsIndexInMix(alternative))
                        AddKredit(ek, bk, Liste, z);
            return Liste.Count == 0 ? null : Liste.ToArray();
        }

        public ZinsParam ZinsParam()
        {
            return new ZinsParam(this.faktoreninventar, this.Planungen);
        }

        public ZinsParam ZinsParam(int years)
        {
            // The overload with years passes the horizon on to ZinsParam; the other overload
            // leaves it out.
            return new ZinsParam(this.faktoreninventar, this.Planungen, years);
        }

        #region properties
        public ACParam ACParam
        {
            get
            {
                return m_doc.ACParam();
            }
        }

        public double DispoLimit
        {
            // The member content is unboxed to double, so anything other than a boxed double
            // throws.
            get { return (double)(m_dl ?? (m_dl = new FastWrap<Object>(m_doc, "NORLEBEX.DISPOLIMIT"))).Content; }
        }

        public DispoParameter Dispoparameter
        {
            get { return (m_dp ?? (m_dp = KS.DispoParameter.Wrap(m_doc))).Content; }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "doc")]
        public IDocument doc
        {
            get { return (IDocument)m_doc; }
        }

        public Faktoreninventar faktoreninventar
        {
            get { return (m_fi ?? (m_fi = RF.RFI.Wrap(m_doc))).Content; }
        }

        public Jahresabschluesse Jahresabschluesse
        {
            get { return (m_ist ?? (m_ist = JA.ISTJAHRESABSCHLUESSE.Wrap(m_doc))).Content; }
        }

        public Kreditinventar kreditinventar
        {
            get { return (m_ki ?? (m_ki = KS.Kredite.Wrap(m_doc))).Content; }
        }

        public Jahresabschluesse Planungen
        {
            get { return (m_plan ?? (m_plan = JA.PLANJAHRESABSCHLUESSE.Wrap(m_doc))).Content; }
        }

        public Findings Sim
        {
            get { return m_doc.Findings(); }
        }
        #endregion

        /// <summary>
        /// Holds precomputed per-balance-period figures for one credit; every array is indexed in
        /// parallel with z.Bilanzintervalle.
        /// </summary>
        public class KreditInitializer
        {
            public readonly double[] geplanteTilgung;
            public readonly bool[] kurzfristig;
            public readonly EffectKredite.VarZinsPhase[] phasen;
            public readonly double[] restschuld;
            public readonly IThreadedFaktoreninventar rf;
            public readonly double[] tilgung;
            public readonly double[] zinsaufwand;
            public readonly KreditRelation relation;

            public KreditInitializer(EffectKredite ek, string name, Kreditphasen kr, ZinsParam z, KreditRelation relation)
            {
                var LL = new List<EffectKredite.VarZinsPhase>();

                restschuld = new double[z.Bilanzintervalle.Length];
                tilgung = new double[z.Bilanzintervalle.Length];
                geplanteTilgung = new double[z.Bilanzintervalle.Length];
                zinsaufwand = new double[z.Bilanzintervalle.Length];
                this.relation = relation;

                var zinsaufwändeInKreditInterval = new double[z.Bilanzintervalle.Length];

                for (int j = 0; j < z.Bilanzintervalle.Length; j++)
                {
                    // Remaining debt is taken at the end of each balance interval; geplanteTilgung
                    // uses the EUR variant of the repayment.
                    restschuld[j] = kr.Restschuld(z.Bilanzintervalle[j].ende, z);
                    tilgung[j] = kr.Tilgung(z.Bilanzintervalle[j], z);
                    geplanteTilgung[j] = kr.TilgungEUR(z.Bilanzintervalle[j], z);
                    zinsaufwand[j] = 0;
                }

                foreach (var p in new PhaseEnumerator(kr, z))
                {
                    var zins = p.Phase.Zinssatz;
                    // Any rate other than the fixed marker is treated as variable.
                    if (zins.Varzins != "FIX")
                    {
                        var kreditintervals = p.Phase.AbsoluteIntervals(p);

                        bool firsttime = true;
                        for (int i = 0; i < z.Bilanzstichtage.Length; i++)
                        {
                            // The buffer is shared across phases and is reset for each balance
                            // date.
                            zinsaufwändeInKreditInterval[i] = 0; 
                            // Each credit interval ending inside balance interval i adds the
                            // phase's remaining debt at balance date i times the interval length
                            // in years, e.g. 50000 × 0.25 = 12500.
                            foreach (var d in kreditintervals)
                                if (z.Bilanzintervalle[i].Contains(d.ende))
                                    zinsaufwändeInKreditInterval[i] += p.Phase.Restschuld(p, z.Bilanzstichtage[i], z) * d.LengthInYears;

                            if (!firsttime)
                                zinsaufwand[i] += zinsaufwändeInKreditInterval[i] * p.Phase.Zinssatz.Erwartungswert((Faktoreninventar)ek.Risikofaktoren[i], i);
                        }
                        // Only phases with a non-zero weight become a VarZinsPhase, named after
                        // the credit and the phase type; the weights are copied because the buffer
                        // is reused for the next phase.
                        if (firsttime && !IsEmpty(zinsaufwändeInKreditInterval))
                            LL.Add(new EffectKredite.VarZinsPhase(name + " - " + p.Phase.GetType().Name, Copy(zinsaufwändeInKreditInterval), zins, z.DateToYear(kr.anfang)));
                    }
                    else
                    {
                        // Fixed-rate phases add their own interest for each balance interval
                        // directly.
                        for (int i = 0; i < z.Bilanzstichtage.Length; i++)
                            zinsaufwand[i] += p.Phase.Zinsaufwand(p, z.Bilanzintervalle[i], z);
                    }
                }
                // The threaded factor inventory is taken from ek as it is.
                rf = ek.Risikofaktoren;
                phasen = LL.ToArray();
                // phasen must be assigned before this check, because IsEmpty also looks at it;
                // kurzfristig stays null for empty initializers.
                if (!IsEmpty())
                {
                    var ende = kr.ende;
                    // A credit counts as short-term at a balance date when it ends earlier than
                    // LangfristigAbRestlaufzeitInMonaten + 12 months after that date; with 0, that
                    // means within a year.
                    kurzfristig = z.Bilanzstichtage.Select(x => ende < x.AddMonths(ek.LangfristigAbRestlaufzeitInMonaten + 12)).ToArray();
                }
            }

            public static double[] Copy(double[] d)
            {
                var ret = new double[d.Length];
                Array.Copy(d, ret, d.Length);
                return ret;
            }

            /// <summary>
            /// True only when all four arrays are zero and no variable-rate phase was recorded.
            /// </summary>
            public bool IsEmpty()
            {
                return
                    IsEmpty(restschuld) &&
                    IsEmpty(tilgung) &&
                    IsEmpty(geplanteTilgung) &&
                    IsEmpty(zinsaufwand) &&
                    (phasen == null || phasen.Count() == 0);
            }

            /// <summary>
            /// all entries are 0
            /// </summary>
            /// <returns>true for [0,0,0], false for [1,0,0] etc</returns>
            public static bool IsEmpty(double[] d)
            {
                // An empty array also counts as empty, and NaN counts as non-zero.
                foreach (var i in d)
                    if (i != 0)
                        return false;
                return true;
            }
        }
    }

    [NodeAttribute("Kreditspiegel", "Kreditspiegel(Standard)")]
    public class KrediteNode : FormNode
    {
        protected string m_docmemberitem;
        protected FormKredite m_form;
        protected SafeWrap<Kreditinventar> m_ki;
        protected bool m_mitinstrumenten;
        protected bool m_sanierungskredite;

        public KrediteNode()
        {
            m_docmemberitem = "NORLEBEX.Kredite";
        }

        public override System.Windows.Forms.Control control()
        {
            return Form;
        }

        protected void OnKreditAdded(BaseKredit k)
        {
            // Credits added after the document is set get a child node with the node's current
            // settings.
            base.Nodes.Add(new Kreditnode(k, m_mitinstrumenten, m_document, m_sanierungskredite, InstrumentTypen));
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // An empty member name falls back to the default.
            if (string.IsNullOrEmpty(this.m_docmemberitem))
                this.m_docmemberitem = "NORLEBEX.Kredite";
            this.m_ki = new SafeWrap<Kreditinventar>(m_document, m_docmemberitem);
            if (m_ki != null)
            {
                foreach (BaseKredit bk in m_ki.Content.kredite)
                    base.Nodes.Add(new Kreditnode(bk, m_mitinstrumenten, m_document, m_sanierungskredite, InstrumentTypen));
                // Existing credits get child nodes first; the handler then catches later
                // additions.
                m_ki.Content.KreditAdded += new Kreditinventar.KreditAddedEventHandler(OnKreditAdded);
            }
        }

        public override Evdavik.Render.Report GetReport(Evdavik.Render.ParagraphCreationArguments args)
        {
            // The report is a single paragraph from FormKredite.CreateRI and receives no data from
            // this node.
            return new Evdavik.Render.Report(new Evdavik.Render.Paragraph(FormKredite.CreateRI(), null));
        }

        public override void ToForm()
        {
            base.ToForm();
            this.Form.Render();
        }

        #region properties
        [NodeSwitch("Dokument Member String", EnumClass = "Kreditspiegel")]
        public string DocumentMemberItem
        {
            get { return m_docmemberitem; }
            set
            {
                // Null or empty values are ignored. A new name is refused once a document is
                // attached, because OnSetDocument has already built the inventory wrapper from the
                // old name.
                if (!string.IsNullOrEmpty(value))
                {
                    if (m_document != null)
                        throw new InvalidOperationException("cannot set DocumentMemberItem of KrediteNode, with document already attached");
                    m_docmemberitem = value;
                }
            }
        }
        protected FormKredite Form
        {
            get
            {
                // Without a document there is no form; otherwise the form is built once from the
                // inventory.
                if (m_document == null)
                    return null;

                if (m_form == null)
                {
                    KreditTyp styp = KreditTypen;
                    // The all-credits type is replaced by Kontokorrent when building the credit
                    // menu.
                    if (styp == KreditTyp.AlleKredite)
                        styp = KreditTyp.Kontokorrent;
                    m_form = new FormKredite(m_ki.Content, m_document, KSSetup.CreateKreditMenu(styp));
                }
                return m_form;
            }
        }

        [NodeSwitch("Instrumenttypen")]
        public InstrumentTyp InstrumentTypen { get; set; }

        [NodeSwitch("Kredittypen")]
        public KreditTyp KreditTypen { get; set; }

        [NodeSwitch("Mit Instrumenten")]
        public bool MitInstrumenten
        {
            get { return m_mitinstrumenten; }
            set
            {
                m_mitinstrumenten = value;
                // Setting the flag also updates every existing child node.
                foreach (Kreditnode kn in base.Nodes)
                    kn.MitInstrumenten = value;
            }
        }

        [NodeSwitch("SanierungsRecovery")]
        public bool SanierungsRecovery
        {
            // SanierungsRecovery is the inverse of m_sanierungskredite; the setter stores the
            // negation and passes it on to the children.
            get { return !m_sanierungskredite; }
            set
            {
                m_sanierungskredite = !value;
                foreach (Kreditnode kn in base.Nodes)
                    kn.SanierungsKredite = !value;
            }
        }
        #endregion
    }
}
