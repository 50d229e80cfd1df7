/*
 * Keeps a list of credits and sums remaining debt, recovery values and interest expense over it.
 * It also models a write-off instrument that rewrites a credit's phase list, ties a credit to an
 * editor tree node, registers an options page, and defines the period arithmetic shared by all
 * credit phases. Kreditinventar keeps its list in step with each credit through the credit's
 * Deleted event, so a deletion requested on a credit removes it here and raises KreditDeleted.
 * KreditLoeschung.ModifyKredit splits the phase active on the effective date and inserts a closing
 * phase; its preview and payment methods compute from that changed sequence. KreditPhase turns a
 * total length and a period length into relative and calendar periods, and splitting and
 * remaining-debt calculation build on those periods.
 */
using norlebex.Divers;
using norlebex.Risikofaktor;
using norlebex.uprofil;
using teldarel.data;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Framework;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;

namespace norlebex.KreditSpiegel {
    #region Kreditinventar
    /// <summary>
    /// Ordered set of credits with unique display names. Filter members return new inventories over
    /// the same credit objects, and sum members add up per-credit values from each credit's phase
    /// sequence.
    /// </summary>
    public class Kreditinventar {
        /// <summary>
        /// Backing list. Credits added through AddKredit or the kredite setter are subscribed to
        /// OnDeleted. Credits passed to the collection constructor are not subscribed.
        /// </summary>
        protected List<BaseKredit> m_kredite;

        public Kreditinventar() {
            m_kredite = new List<BaseKredit>();
        }

        /// <summary>
        /// Copies the references into a fresh list without renaming or subscribing, so filtered
        /// views built this way raise no events and do not react to deletions.
        /// </summary>
        public Kreditinventar(ICollection<BaseKredit> kredite) {
            m_kredite = new List<BaseKredit>();
            m_kredite.AddRange(kredite);
        }

        public delegate void KreditAddedEventHandler(BaseKredit k);

        public event KreditAddedEventHandler KreditAdded;

        public delegate void KreditDeletedEventHandler(BaseKredit k);

        public event KreditDeletedEventHandler KreditDeleted;

        /// <summary>
        /// Renames on collision using the original name plus a counter. With "A" and "A(1)" already
        /// present, the new credit becomes "A(2)", not "A(1)(1)". The incoming credit object itself
        /// is changed.
        /// </summary>
        public void AddKredit(BaseKredit k) {
            string bez = k.bezeichnung;
            int nr = 1;
            // The check looks the current name up in this inventory only, so a name is unique
            // within this list, not across inventories.
            while(kreditbyname(k.bezeichnung) != null) {
                k.bezeichnung = String.Format("{0}({1})", bez, nr);
                nr++;
            }
            m_kredite.Add(k);
            // Listeners are notified before the Deleted subscription is made, so the credit is
            // already in the list when the handlers run.
            KreditAdded?.Invoke(k);
            k.Deleted += new BaseKredit.DeletedEventHandler(OnDeleted);
        }

        public void AddKredite(ICollection<BaseKredit> k) {
            foreach(BaseKredit bk in k) {
                AddKredit(bk);
            }
        }

        /// <summary>
        /// Builds a new inventory from the result of each credit's ApplyInstrumenteMix. The results
        /// go through AddKredit, so they are renamed on collision and subscribed to the new
        /// inventory's OnDeleted.
        /// </summary>
        public Kreditinventar ApplyInstrumenteMix(ZinsParam z, Mix mix) {
            Kreditinventar ki = new Kreditinventar();
            foreach(BaseKredit k in m_kredite) {
                ki.AddKredit(k.ApplyInstrumenteMix(z, mix));
            }
            return ki;
        }

        /// <summary>
        /// Always takes index 0 instead of iterating, because removal happens inside the loop. The
        /// loop ends only if each RequestDelete leads, through the Deleted subscription to
        /// OnDeleted and RemoveKredit, to the credit leaving m_kredite.
        /// </summary>
        public void ClearKredite() {
            while(m_kredite.Count > 0) {
                m_kredite[0].RequestDelete();
            }
        }

        /// <summary>
        /// Numbers the credits in list order with a translated format whose spaces become
        /// underscores. Starting at 1 with three credits, the ids use 1, 2 and 3, and 4 is returned
        /// so a caller can continue numbering in another inventory.
        /// </summary>
        public int CreateUniqueIDs(int startwith = 1) {
            foreach(BaseKredit kr in m_kredite) {
                kr.id = String.Format(_CentralServices.Translator(Central.Instance)["VC.FormatKredit"].Replace(' ', '_'), startwith);
                startwith++;
            }
            return startwith;
        }

        [XmlIgnore]
        public Kreditinventar DispoKredite {
            get {
                List<BaseKredit> kl = new List<BaseKredit>();
                foreach(BaseKredit k in m_kredite) {
                    if(k.IsDispo) {
                        kl.Add(k);
                    }
                }
                return new Kreditinventar(kl);
            }
        }

        /// <summary>
        /// Uses |= rather than ||, so every credit is asked and can append to message even after a
        /// match has been found. HatZinsReference works the same way.
        /// </summary>
        public bool HatWaehrungReference(string zins, List<string> message) {
            bool bRet = false;
            foreach(BaseKredit kr in m_kredite) {
                bRet |= kr.HatWaehrungReference(zins, message);
            }
            return bRet;
        }

        public bool HatZinsReference(string zins, List<string> message) {
            bool bRet = false;
            foreach(BaseKredit kr in m_kredite) {
                bRet |= kr.HatZinsReference(zins, message);
            }
            return bRet;
        }

        /// <summary>
        /// Returns the first credit whose id matches, or null. Ids can repeat until CreateUniqueIDs
        /// has run.
        /// </summary>
        public BaseKredit kredit(string id) {
            return m_kredite.Where(x => (x.id == id)).FirstOrDefault();
        }

        public BaseKredit kreditbyname(string name) {
            return m_kredite.Where(x => (x.bezeichnung == name)).FirstOrDefault();
        }

        /// <summary>
        /// Keeps non-dispo credits whose last phase ends strictly after at + span. For at = 1 Jan
        /// and span = one year, a credit ending on 2 Jan of the following year is kept.
        /// </summary>
        public Kreditinventar KrediteMitRestlaufzeitGreaterThan(DateTime at, TimeSpan span) {
            List<BaseKredit> l = new List<BaseKredit>();
            DateTime endezeit = at.Add(span);
            foreach(BaseKredit k in m_kredite) {
                if(!k.IsDispo && DateTime.Compare(k.Kreditphasen.ende, endezeit) > 0) {
                    l.Add(k);
                }
            }
            return new Kreditinventar(l);
        }

        /// <summary>
        /// Complement window of the method above: non-dispo credits ending after at but no later
        /// than at + span. Credits already ended at or before at fall into neither result.
        /// </summary>
        public Kreditinventar KrediteMitRestlaufzeitLessEqual(DateTime at, TimeSpan span) {
            List<BaseKredit> l = new List<BaseKredit>();
            DateTime endezeit = at.Add(span);
            foreach(BaseKredit k in m_kredite) {
                if(!k.IsDispo) {
                    DateTime de = k.Kreditphasen.ende;
                    // Uses the non-short-circuit &, so both comparisons are evaluated. The result
                    // is the same as with &&.
                    if(DateTime.Compare(de, at) > 0 & DateTime.Compare(de, endezeit) <= 0) {
                        l.Add(k);
                    }
                }
            }
            return new Kreditinventar(l);
        }

        [XmlElement("kredit")]
        public BaseKredit[] kredite {
            get {
                return m_kredite.ToArray();
            }

            set {
                // Detaches the handler from the old credits before clearing, so replaced credits
                // no longer remove themselves from this list. The new credits are subscribed but
                // not renamed, and no KreditAdded event is raised.
                if(m_kredite != null) {
                    foreach(BaseKredit k in m_kredite) {
                        k.Deleted -= new BaseKredit.DeletedEventHandler(OnDeleted);
                    }
                }
                m_kredite.Clear();
                if(value != null) {
                    m_kredite.AddRange(value);
                    foreach(BaseKredit k in m_kredite) {
                        k.Deleted += new BaseKredit.DeletedEventHandler(OnDeleted);
                    }
                }
            }
        }

        /// <summary>
        /// Iterates over the array copy from the kredite getter, not the live list.
        /// </summary>
        public void LockPhasen(ZinsParam zp) {
            foreach(BaseKredit kr in kredite) {
                kr.LockPhasen(zp);
            }
        }

        [XmlIgnore]
        public Kreditinventar NichtDispoKredite {
            // Same filter idea as DispoKredite, inverted and written with LINQ.
            get {
                return new Kreditinventar(m_kredite.Where(x => !(x.IsDispo)).ToArray());
            }
        }

        protected void OnDeleted(BaseKredit k) {
            RemoveKredit(k);
        }

        /// <summary>
        /// Unsubscribes first, then removes the credit and raises KreditDeleted. Removing a credit
        /// that is not in the list still raises the event.
        /// </summary>
        public void RemoveKredit(BaseKredit k) {
            k.Deleted -= new BaseKredit.DeletedEventHandler(OnDeleted);
            m_kredite.Remove(k);
            KreditDeleted?.Invoke(k);
        }

        public void RemoveWaehrungReference(string zins) {
            foreach(BaseKredit kr in m_kredite) {
            }
        }

        public void RemoveZinsReference(string zins) {
            foreach(BaseKredit kr in m_kredite) {
            }
        }

        /// <summary>
        /// Adds each credit's remaining debt in EUR on the date at. An empty inventory yields 0.
        /// </summary>
        public double RestschuldEUR(ZinsParam z, DateTime at) {
            double restschuld = 0;
            foreach(BaseKredit kr in m_kredite) {
                restschuld += kr.Kreditphasen.RestschuldEUR(at, z);
            }
            return restschuld;
        }

        /// <summary>
        /// year indexes z.Bilanzstichtage, so it must be a valid index into that collection, not a
        /// calendar year.
        /// </summary>
        public double RestschuldEUR(ZinsParam z, int year) {
            return RestschuldEUR(z, z.Bilanzstichtage[year]);
        }

        /// <summary>
        /// The document overloads build a ZinsParam from the document through KreditDoc on every
        /// call.
        /// </summary>
        public double RestschuldEUR(IDocument doc, DateTime at) {
            return RestschuldEUR(new KreditDoc(doc).ZinsParam(), at);
        }

        public double RestschuldEUR(IDocument doc, int year) {
            return RestschuldEUR(new KreditDoc(doc).ZinsParam(), year);
        }

        /// <summary>
        /// For each credit, applies the restructuring recovery rate when mitsanierung is set and
        /// the normal one otherwise, then adds the recovered values of the remaining debts.
        /// </summary>
        public double RestschuldRecoveryEUR(ZinsParam z, DateTime at, bool mitsanierung) {
            double restschuld = 0;
            foreach(BaseKredit kr in m_kredite) {
                Recovery recovery = mitsanierung ? kr.RecoveryRateSanierung : kr.RecoveryRate;
                restschuld += recovery.RecoveryWert(kr.Kreditphasen.RestschuldEUR(at, z));
            }
            return restschuld;
        }

        public double RestschuldRecoveryEUR(ZinsParam z, int year, bool mitsanierung) {
            return RestschuldRecoveryEUR(z, z.Bilanzstichtage[year], mitsanierung);
        }

        public double RestschuldRecoveryEUR(IDocument doc, int year, bool mitsanierung) {
            return RestschuldRecoveryEUR(new KreditDoc(doc).ZinsParam(), year, mitsanierung);
        }

        public void UnlockPhasen() {
            foreach(BaseKredit kr in kredite) {
                kr.UnlockPhasen();
            }
        }

        /// <summary>
        /// Sum of each credit's interest expense in EUR over the interval. The year overload reads
        /// the interval from z.Bilanzintervalle by index.
        /// </summary>
        public double ZinsaufwandEUR(ZinsParam z, Interval interval) {
            return m_kredite.Sum(x => x.Kreditphasen.ZinsaufwandEUR(interval, z));
        }

        public double ZinsaufwandEUR(ZinsParam z, int year) {
            return ZinsaufwandEUR(z, z.Bilanzintervalle[year]);
        }

        public double ZinsaufwandEUR(IDocument doc, Interval interval) {
            return ZinsaufwandEUR(new KreditDoc(doc).ZinsParam(), interval);
        }

        public double ZinsaufwandEUR(IDocument doc, int year) {
            return ZinsaufwandEUR(new KreditDoc(doc).ZinsParam(), year);
        }
    }
    #endregion
    #region KreditLoeschung
    /// <summary>
    /// Instrument that ends or reduces a credit on AnfangWirkung through a buy-out amount
    /// (Abloese), a waiver (Erlass) and a final repayment (Tilgung). Setting a different value
    /// raises OnModified.
    /// </summary>
    public class KreditLoeschung : BaseInstrument {
        protected double m_abloese = 0;
        protected DateTime m_AnfangWirkung;
        protected double m_erlass = 0;
        protected bool m_final = false;
        protected double m_tilgung = 0;

        public KreditLoeschung() {
            // New instances are denominated in EUR.
            Waehrung = "EUR";
        }

        public override IInstrumentControl CreateControl(BaseKredit bi, ErrorProvider ep, Faktoreninventar fi) {
            FormKreditLoeschung ctrl = new FormKreditLoeschung();
            ctrl.SetErrorProvider(ep);
            return ctrl;
        }

        /// <summary>
        /// Yields no income and, through Kosten, no costs. Its effect on payments comes only from
        /// the phase rewrite in ModifyKredit.
        /// </summary>
        public override double ErtragEUR(Interval interval, Kreditphasen k, ZinsParam z) {
            return 0;
        }

        /// <summary>
        /// Column names use myindex + 1, so index 0 writes ITilgung1, IZinsaufwand1, ISonder1 and
        /// IRestschuld1. These match the MappingName values produced by PreviewColumns.
        /// </summary>
        public override void FillPreviewColumns(int myindex, DataRow dr, Interval interval, Kreditphasen k, ZinsParam z) {
            string tilg = String.Format("ITilgung{0}", myindex + 1);
            string zinsaufw = String.Format("IZinsaufwand{0}", myindex + 1);
            string sonder = String.Format("ISonder{0}", myindex + 1);
            string restschuld = String.Format("IRestschuld{0}", myindex + 1);
            // If the instrument starts before the credit, or before the first balance interval,
            // every column is set to positive infinity and the phase rewrite is not attempted.
            if(DateTime.Compare(_Anfang, k.anfang) < 0 | DateTime.Compare(_Anfang, z.Bilanzintervalle[0].anfang) < 0) {
                dr[tilg] = double.PositiveInfinity;
                dr[zinsaufw] = double.PositiveInfinity;
                dr[sonder] = double.PositiveInfinity;
                dr[restschuld] = double.PositiveInfinity;
                return;
            }
            Kreditphasen modiert = ModifyKredit(k, z);
            dr[tilg] = modiert.Tilgung(interval, z);
            dr[zinsaufw] = modiert.Zinsaufwand(interval, z);
            // The special payment shown is Abloese + Tilgung, only for the interval that contains
            // the effective date. Erlass is left out because it is waived rather than paid.
            if(interval.Contains(AnfangWirkung)) {
                dr[sonder] = Abloese + Tilgung;
            } else {
                dr[sonder] = 0;
            }
            dr[restschuld] = modiert.RestschuldEUR(interval.ende, z);
        }

        public override string GenericName(BaseKredit bi) {
            return _CentralServices.Translator(Central.Instance)["VC.KreditLoeschung"];
        }

        public override double Kosten(Interval interval, Kreditphasen k, ZinsParam z) {
            return 0.0;
        }

        /// <summary>
        /// Payment effect of the instrument: the modified credit's rate minus the original rate for
        /// the same interval.
        /// </summary>
        protected override double MixZahlung(Interval interval, Kreditphasen kr, ZinsParam zp) {
            return ModifyKredit(kr, zp).Rate(interval, zp) - kr.Rate(interval, zp);
        }

        /// <summary>
        /// Returns k unchanged when no phase is active on AnfangWirkung or the phase cannot be
        /// split there. Otherwise it returns a new Kreditphasen, and the phases of k are not
        /// changed.
        /// </summary>
        public override Kreditphasen ModifyKredit(Kreditphasen k, ZinsParam zp) {
            int i = k.PhaseAt(m_AnfangWirkung);
            if(i < 0) {
                return k;
            }
            // The enumerator is advanced i + 1 times so that Current is phase i, carrying the
            // absolute dates that Split needs.
            PhaseEnumerator ie = new PhaseEnumerator(k, zp);
            for(int l = 0; l <= i; l++) {
                ie.MoveNext();
            }
            KreditPhase[] pphase = ie.Current.Phase.Split(ie.Current, m_AnfangWirkung.Date);
            if(pphase == null) {
                return k;
            }
            // The loan is treated as settled when Final is set, or when buy-out, waiver and
            // repayment together match the remaining debt within 0.0001.
            double d = Abloese + Erlass + Tilgung;
            double restschuld = k.Restschuld(m_AnfangWirkung, zp);
            if(Final || Math.Abs(d - restschuld) < 0.0001) {
                // Settled case: i phases before the split, the first half of the split phase, then
                // the closing phase. Everything after the effective date is dropped.
                KreditPhase[] ph = new KreditPhase[(i + 1) + 1];
                if(i > 0) {
                    Array.Copy(k.phasen, ph, i);
                }
                ph[i] = pphase[0];
                PhaseSchluss schluss = new PhaseSchluss() {
                    Schlusstilgung = Tilgung,
                    Abloese = Abloese,
                    Final = true
                };
                if(Final) {
                    // For a final write-off the waiver takes up whatever is left. With a remaining
                    // debt of 1000, Abloese 300 and Tilgung 200, Erlass becomes 500.
                    schluss.Erlass = restschuld - Abloese - Tilgung;
                } else {
                    schluss.Erlass = Erlass;
                }
                ph[i + 1] = schluss;
                return new Kreditphasen(k.kredit, ph);
            }

            // Partial case keeps the whole tail. With 3 phases and i = 1, the result is [p0, first
            // half, closing, second half, p2]. That is 5 slots, and p2 is copied from index 2 to
            // index 4.
            KreditPhase[] kreditPhaseArray = new KreditPhase[k.Length + 1 + 1];
            if(i > 0) {
                Array.Copy(k.phasen, kreditPhaseArray, i);
            }
            kreditPhaseArray[i] = pphase[0];
            PhaseSchluss phaseschluss = new PhaseSchluss() {
                Abloese = Abloese,
                Erlass = Erlass,
                Schlusstilgung = Tilgung,
                Final = false
            };
            kreditPhaseArray[i + 1] = phaseschluss;
            kreditPhaseArray[i + 2] = pphase[1];
            if(i < k.Length) {
                Array.Copy(k.phasen, i + 1, kreditPhaseArray, i + 3, k.Length - i - 1);
            }
            return new Kreditphasen(k.kredit, kreditPhaseArray);
        }

        public override DataGridTextBoxColumn[] PreviewColumns(int myindex, int TotalInstruments) {
            DataGridTextBoxColumn tilg = new DataGridTextBoxColumn();
            ILocalizeString lang = _CentralServices.Translator(Central.Instance);
            tilg.MappingName = String.Format("ITilgung{0}", myindex + 1);
            tilg.HeaderText = String.Format(lang["VC.StrFormatTilgung"], myindex + 1, Bezeichnung);
            DataGridTextBoxColumn zinsaufw = new DataGridTextBoxColumn() {
                MappingName = String.Format("IZinsaufwand{0}", myindex + 1),
                HeaderText = String.Format(lang["VC.StrFormatZinsaufwand"], myindex + 1, Bezeichnung)
            };
            DataGridTextBoxColumn sonder = new DataGridTextBoxColumn() {
                MappingName = String.Format("ISonder{0}", myindex + 1),
                HeaderText = String.Format(lang["VC.StrFormatSondertilgung"], myindex + 1, Bezeichnung)
            };
            DataGridTextBoxColumn restschuld = new DataGridTextBoxColumn() {
                MappingName = String.Format("IRestschuld{0}", myindex + 1),
                HeaderText = String.Format(lang["VC.StrFormatRestSchuld"], myindex + 1, Bezeichnung)
            };
            return new DataGridTextBoxColumn[] { tilg, zinsaufw, sonder, restschuld };
        }

        public override DateTime _Anfang {
            get { return m_AnfangWirkung; }
        }

        public double Abloese {
            get {
                return m_abloese;
            }
            set {
                if(m_abloese != value) {
                    m_abloese = value;
                    OnModified();
                }
            }
        }

        public DateTime AnfangWirkung {
            get {
                return m_AnfangWirkung;
            }
            set {
                if(DateTime.Compare(value, m_AnfangWirkung) != 0) {
                    m_AnfangWirkung = value;
                    OnModified();
                }
            }
        }

        public double Erlass {
            get {
                return m_erlass;
            }
            set {
                if(m_erlass != value) {
                    m_erlass = value;
                    OnModified();
                }
            }
        }

        public bool Final {
            get {
                return m_final;
            }
            set {
                if(m_final != value) {
                    m_final = value;
                    OnModified();
                }
            }
        }

        public double Tilgung {
            get {
                return m_tilgung;
            }
            set {
                if(m_tilgung != value) {
                    m_tilgung = value;
                    OnModified();
                }
            }
        }
    }
    #endregion
    #region Kreditnode
    /// <summary>
    /// Tree node that edits one credit. It follows the credit's Activate, Renamed and Deleted
    /// events to select, rename or remove itself.
    /// </summary>
    public class Kreditnode : FormNode {
        protected FormKredit form;
        protected BaseKredit kredit;
        /// <summary>
        /// Das Faktoreninventar des Dokuments
        /// </summary>
        protected SafeWrap<Faktoreninventar> m_fi;
        protected bool m_MitInstrumenten = false;
        /// <summary>
        /// Die Jahresabschlüsse der Planung
        /// </summary>
        protected SafeWrap<Jahresabschluesse> m_planungen;
        protected bool m_Sanierungskredite = false;

        public Kreditnode(BaseKredit kredit, bool mitinstrumenten, IDocument doc, bool istsanierungskredit, InstrumentTyp instrumenteMenu)
            : base(kredit.bezeichnung, 0, doc) {
            this.kredit = kredit;
            ImageIndex = 7;
            kredit.Activate += new BaseKredit.ActivateEventHandler(OnSelfActivate);
            kredit.Renamed += new BaseKredit.RenamedEventHandler(OnRename);
            kredit.Deleted += new BaseKredit.DeletedEventHandler(OnDelete);
            // The editor is chosen by the type of the first phase. Only the general FormKredit
            // receives the instrument flags and the instrument menu.
            if(kredit.Phasen[0] is PhaseMezzanine) {
                form = new FormMezzanineFrame();
            } else if(kredit.Phasen[0] is PhaseABS) {
                form = new FormKreditABS(doc);
            } else {
                form = new FormKredit(kredit.PhaseControls(kredit, doc), mitinstrumenten, istsanierungskredit);
                form.it = instrumenteMenu;
            }
        }

        public override Control control() {
            return form;
        }

        /// <summary>
        /// Reads the edited credit and its instruments back from the form. The form then holds the
        /// credit that this node refers to.
        /// </summary>
        public override void FromForm() {
            base.FromForm();
            kredit = form.kredit;
            kredit.Instrumente = form.instrumente;
        }

        /// <summary>
        /// Removes this node from its parent, so the node must already be attached to a parent when
        /// the credit is deleted.
        /// </summary>
        protected void OnDelete(BaseKredit k) {
            kredit.Activate -= new BaseKredit.ActivateEventHandler(OnSelfActivate);
            kredit.Renamed -= new BaseKredit.RenamedEventHandler(OnRename);
            Parent.Nodes.Remove(this);
        }

        protected void OnRename(BaseKredit k) {
            Rename(kredit.bezeichnung);
        }

        protected void OnSelfActivate() {
            if(TreeView != null) {
                TreeView.SelectedNode = this;
            }
        }

        /// <summary>
        /// Sets the wrappers that ToForm reads, so the document must be set before ToForm is
        /// called.
        /// </summary>
        protected override void OnSetDocument() {
            base.OnSetDocument();
            m_planungen = JA.PLANJAHRESABSCHLUESSE.Wrap(m_document);
            m_fi = Faktoreninventar.DefaultWrap(m_document);
        }

        /// <summary>
        /// The form's ZinsParam is built fresh from the factor inventory and the planned annual
        /// accounts. The credit and its instruments are assigned between LockUpdate and
        /// UnlockUpdate.
        /// </summary>
        public override void ToForm() {
            base.ToForm();
            form.ZinsParam = new ZinsParam(m_fi.Content, m_planungen.Content);
            form.LockUpdate();
            form.kredit = kredit;
            form.instrumente = kredit.Instrumente;
            form.UnlockUpdate();
        }

        public bool MitInstrumenten {
            get {
                return m_MitInstrumenten;
            }
            set {
                m_MitInstrumenten = value;
            }
        }

        public BaseKredit RefKredit {
            get {
                return kredit;
            }
        }
        public bool SanierungsKredite {
            get {
                return m_Sanierungskredite;
            }
            set {
                m_Sanierungskredite = value;
            }
        }
    }
    #endregion
    #region OptionsPage
    [OptionsPage("KreditPage", "Kreditspiegel-ABS")]
    public class KreditPageDefinition : OptionsPageDefinition {

        public KreditPageDefinition()
            : base("KreditPage", "Kreditspiegel") {

        }

        public override UserControl CreatePage(IFormOptions form, IDocument doc)
        {
            // The page is built with the document's dispo parameters from KS.DispoParameter.
            return new KreditPage(form, doc.Get(KS.DispoParameter));
        }
    }
    #endregion
    #region KreditPhase
    /// <summary>
    /// Eine Phase eines Kredites - besitzt eine vordefinierte Rückzahlungsstruktur (Annuität,
    /// Anfangs-, Endtilgung etc.).
    /// </summary>
    public abstract class KreditPhase
    {
        /// <summary>
        /// The time span of one period in the phase - this defaults to one year.
        /// </summary>
        protected DaySpan m_PeriodLength = new DaySpan(1, 0, 0);

        /// <summary>
        /// Die Gesamtlaufzeit der Phase
        /// </summary>
        protected DaySpan m_TotalLength;

        public delegate void ModifiedEventHandler(KreditPhase ph);

        public event ModifiedEventHandler Modified;

        /// <summary>
        /// Berechnet die absoluten Intervallteile der Perioden im Verhältnis zum der angegebenen Start der Phase
        /// </summary>
        /// <param name="ph">Die Phase, auf deren Start die Datumsangaben der Perioden bezogen sind</param>
        public KalenderInterval[] AbsoluteIntervals(PhaseAbsolute ph)
        {
            // Each relative period is placed on the calendar from the running start date. After
            // each period the start moves on by one PeriodLength, so a shorter last period still
            // begins on a period boundary.
            DaySpan[] @intervals = RelativeIntervals();
            KalenderInterval[] absolutes = new KalenderInterval[@intervals.Length];
            DateTime start = ph.PhaseBegin;
            for (int i = 0; i < absolutes.Length; i++)
            {
                absolutes[i] = @intervals[i].Absolute(ph.Kredit.kalender, start);
                start = PeriodLength.Increase(start);
            }
            return absolutes;
        }

        /// <summary>
        /// Calendar interval from begin to begin + TotalLength.
        /// </summary>
        public Interval AbsoluteLength(DateTime begin)
        {
            return new Interval(begin, TotalLength.Increase(begin), false);
        }

        public abstract KreditPhase Clone();

        public abstract KreditPhase[] Split(PhaseAbsolute ph, DateTime at);

        public abstract double Tilgung(PhaseAbsolute ph, Interval interval, ZinsParam z);

        public abstract double Zinsaufwand(PhaseAbsolute ph, Interval interval, ZinsParam z);

        [XmlIgnore]
        public abstract ZinsDefinition Zinssatz { get; set; }

        public virtual bool HasWaehrungReference(string waehrung)
        {
            return false;
        }

        public virtual bool HasZinsReference(string zins)
        {
            // Compares the name with the variable interest definition of Zinssatz. zins must not
            // be null, because Equals is called on it.
            return zins.Equals(Zinssatz.Varzins);
        }

        protected void OnModified()
        {
            if (Modified != null)
            {
                Modified(this);
            }
        }

        /// <summary>
        /// Matches the PropertyChanged handler signature, so changes to an interest definition can
        /// be forwarded as Modified.
        /// </summary>
        protected void OnZinsModified(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
            OnModified();
        }

        public abstract IPhaseControl PhaseControl(BaseKredit k, IDocument doc);

        /// <summary>
        /// Bereitet die Trennung einer Phase am 'at' vor
        /// </summary>
        protected bool PrepareSplit(PhaseAbsolute ph, DateTime at, out DaySpan int1, out DaySpan int2)
        {
            int1 = new DaySpan();
            int2 = new DaySpan();
            // Fails when at lies outside the phase's calendar span or the period length is empty.
            if (!m_TotalLength.Absolute(ph.Kredit.kalender, ph.PhaseBegin).Contains(at))
            {
                return false;
            }
            if (PeriodLength.IsEmpty)
            {
                return false;
            }
            KalenderInterval[] @intervals = AbsoluteIntervals(ph);
            DaySpan total = new DaySpan();
            // Looks for the first period starting on or after at. int1 holds the whole periods
            // before it and int2 the rest. With 5 yearly periods and at in the middle of the third
            // year, int1 is 3 years and int2 is 2 years. With at exactly on the third year's
            // start, they are 2 and 3 years. If the first period already qualifies, or none does,
            // the method returns false.
            for (int i = 0; i < @intervals.Length; i++)
            {
                if (DateTime.Compare(@intervals[i].anfang, at) >= 0)
                {
                    if (i == 0)
                    {
                        return false;
                    }
                    else
                    {
                        int1 = total;
                        int2 = TotalLength.Subtract(total);
                        return true;
                    }
                }
                else
                {
                    total = total.Add(PeriodLength);
                }
            }
            return false;
        }

        /// <summary>
        /// Cuts TotalLength into whole periods plus any remainder. A total of 2 years 6 months with
        /// yearly periods gives [1y, 1y, 6m]. An empty total gives an empty array.
        /// </summary>
        public virtual DaySpan[] RelativeIntervals()
        {
            List<DaySpan> intervals = new List<DaySpan>();
            if (!TotalLength.IsEmpty)
            {
                if (PeriodLength.IsEmpty)
                {
                    intervals.Add(TotalLength);
                }
                else
                {
                    DaySpan total = TotalLength;
                    while (total.IsLargerOrEqualThan(PeriodLength))
                    {
                        intervals.Add(PeriodLength);
                        total = total.Subtract(PeriodLength);
                    }
                    if (!total.IsEmpty)
                    {
                        intervals.Add(total);
                    }
                }
            }
            return intervals.ToArray();
        }

        /// <summary>
        /// Berechnet die Restschuld in der Phase, die am Stichtag 'at' vorliegt
        ///
        /// Liegt 'at' am Tag vor dem Anfang der Phase, wird die Restschuld am Ende der Vorphase geliefert.
        ///
        /// Liegt 'at' vor dem Anfang der Phase, wird immer 0 zurückgeliefert
        ///
        /// Sonst ist die Restschuld die Restschuld am Ende der Vorphase abzüglich der Tilgung seit Phasenbeginn.
        /// </summary>
        public virtual double Restschuld(PhaseAbsolute ph, DateTime at, ZinsParam z)
        {
            // The day before the phase begins returns the previous phase's closing debt. Earlier
            // dates return 0. From the phase start onward, the repayment accumulated since that
            // start is subtracted from the previous phase's closing debt.
            if (DateTime.Compare(at.AddDays(1), ph.PhaseBegin) == 0) return ph.RestschuldEndeVorphase;
            if (DateTime.Compare(at, ph.PhaseBegin) < 0) return 0;
            return ph.RestschuldEndeVorphase - Tilgung(ph, new Interval(ph.PhaseBegin, at, true), z);
        }

        /// <summary>
        /// Berechnet den Sanierungserlös in der Phase, der im Intervall vorliegt. Standardmäßig 0.
        /// </summary>
        public virtual double Sanierungserloes(PhaseAbsolute ph, Interval interval, ZinsParam z, Kreditphasen.ErlassType types)
        {
            return 0.0;
        }

        /// <summary>
        /// Berechnet die Tilgung am Stichtag 'at'.
        /// </summary>
        public double Tilgung(PhaseAbsolute ph, DateTime at, ZinsParam z)
        {
            // The single-date overloads pass an interval that starts and ends at at to the
            // abstract interval overloads.
            return Tilgung(ph, new Interval(at, at, true), z);
        }

        public int TotalPeriods()
        {
            // Number of periods including a shorter remainder period, so 2 years 6 months with
            // yearly periods counts 3.
            return RelativeIntervals().Length;
        }

        /// <summary>
        /// Berechnet den Zinsaufwand am Stichtag 'at'.
        /// </summary>
        public double Zinsaufwand(PhaseAbsolute ph, DateTime at, ZinsParam z)
        {
            return Zinsaufwand(ph, new Interval(at, at, true), z);
        }

        /// <summary>
        /// Die Tilgungsabstände in Monaten
        /// </summary>
        public virtual int PeriodInMonths
        {
            get
            {
                // Days in the span are ignored. 2 years and 3 months gives 27.
                return (PeriodLength.years * 12) + PeriodLength.months;
            }
            set
            {
                if (value != PeriodInMonths)
                {
                    // Splits the month count into years and months and clears the days. 30 becomes
                    // 2 years and 6 months. OnModified is raised only if the value differs from
                    // the current month count.
                    m_PeriodLength.days = 0;
                    m_PeriodLength.months = value % 12;
                    m_PeriodLength.years = value / 12;
                    OnModified();
                }
            }
        }

        /// <summary>
        /// Die Tilgungsabstände als zeitintervall
        /// </summary>
        public virtual DaySpan PeriodLength
        {
            get
            {
                // An empty period is replaced by one year and stored, so the getter never returns
                // an empty span and reading it can change m_PeriodLength.
                if (m_PeriodLength.IsEmpty)
                {
                    m_PeriodLength = new DaySpan(1, 0, 0);
                }
                return m_PeriodLength;
            }
            set
            {
                m_PeriodLength = value;
                OnModified();
            }
        }

        /// <summary>
        /// Die gesamte Laufzeit der Phase
        /// </summary>
        public virtual DaySpan TotalLength
        {
            get
            {
                return m_TotalLength;
            }
            set
            {
                // Raises OnModified on every assignment, even when the value is unchanged, unlike
                // PeriodInMonths.
                m_TotalLength = value;
                OnModified();
            }
        }
    }
    #endregion
}
