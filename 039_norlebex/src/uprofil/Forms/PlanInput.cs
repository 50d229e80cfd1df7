/*
 * Builds a plan-entry form whose lines come from input-line definitions, each mapped to a plan
 * control type chosen by its flags and by whether its template members are writeable. A reference
 * control above the boxes raises four events. The handlers rewrite the plan year (Jahr) from a
 * reference year-end account, rescale items to keep their ratio to sales, and then raise
 * ForceDataToForm so the form reloads. Two transferer sets tie controls to data: CreateTransferers
 * binds the editable values, and CreateTransferersVorgaben binds each control's reference field
 * read-only.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
using teldarel.data;
using Evdavik.TransferItems;
using Evdavik.Formatting;

namespace norlebex.uprofil.Forms {
    /// <summary>
    /// Maßnahmenplanung-Eingabebildschirm
    /// </summary>
    public class PlanInput : Input {
        #region Unterklassen
        /// <summary>
        /// Input data that also carries the transferer used to show reference (Vorgabe) values next
        /// to the plan inputs.
        /// </summary>
        public class PlanData : InputData {
            public Transferer VorgabeTransfer { get; set; }
            public PlanData(Jahresabschluss j, Transferer VorgabeTransfer) : base(j) {
                this.VorgabeTransfer = VorgabeTransfer;
            }
        }
        #endregion
        protected PlanReferenceControl m_reference;
        #region Properties
        [ExternalSwitch("Beim Plan-Import beim Überschreiben alter Daten warnen", ExplicitFullName = "teldarel.uprofil.forms.PlanInput.OverwriteWarning")]
        public static bool OverwriteWarning { get; set; }
        #endregion
        #region PropertyOverride
        /// <summary>
        /// Lines start 6 pixels from the top without a reference control, otherwise 6 below it; a
        /// reference ending at 40 gives 46.
        /// </summary>
        public override int GenericTopLine => reference == null ? 6 : reference.Bottom + 6;
        public PlanReferenceControl reference {
            get {
                return m_reference;
            }
            // Handlers are removed from the old control before being added to the new one, so a
            // replaced control no longer drives this form. Assigning the same control again still
            // leaves exactly one subscription per event.
            set {
                if (m_reference != null) {
                    m_reference.Uebernehmen -= new PlanReferenceControl.UebernehmenEventHandler(this.JahresabschlussUebernehmen);
                    m_reference.ProzenteAendern -= new PlanReferenceControl.ProzenteAendernEventHandler(this.ProzenteAendern);
                    m_reference.UmsatzAendern -= new PlanReferenceControl.UmsatzAendernEventHandler(this.OnUmsatzAendern);
                    m_reference.UmsatzFestlegen -= new PlanReferenceControl.UmsatzFestlegenEventHandler(this.OnUmsatzFestlegen);
                }
                m_reference = value;
                if (m_reference != null) {
                    m_reference.Uebernehmen += new PlanReferenceControl.UebernehmenEventHandler(this.JahresabschlussUebernehmen);
                    m_reference.ProzenteAendern += new PlanReferenceControl.ProzenteAendernEventHandler(this.ProzenteAendern);
                    m_reference.UmsatzAendern += new PlanReferenceControl.UmsatzAendernEventHandler(this.OnUmsatzAendern);
                    m_reference.UmsatzFestlegen += new PlanReferenceControl.UmsatzFestlegenEventHandler(this.OnUmsatzFestlegen);
                }
            }
        }
        /// <summary>
        /// Null when Data is not PlanData; JahresabschlussUebernehmen then does nothing.
        /// </summary>
        protected Transferer VorgabeTransfer { get { return (Data as PlanData)?.VorgabeTransfer;} }
        #endregion
        #region Constructors
        public PlanInput(Evdavik.Properties.PropertyTemplate jt, string[] sections)
            : base(jt, "Plan", sections) { }
        protected PlanInput() : base() { }
        #endregion
        #region OverrideMethods
        /// <summary>
        /// Control choice: separator lines add a separator and stop. Label-only lines get an input
        /// control with its fields hidden and no member binding. A member missing from the template
        /// skips the line. Hidden lines get an invisible zero-size sum control. Lines with a second
        /// member get an extra or tax control. Otherwise, read-only members get a sum control,
        /// quote lines a quote control, "zinsaufwendungen" an interest control, and all else a
        /// plain input.
        /// </summary>
        protected override void Addline(teldarel.data.JAConfig.InputLine il) {
            try {
                if (il.separator) {
                    box.AddSeparator("");
                    return;
                }
                IJAControl control = null;
                if (il.labelonly) {
                    control = new IstInputControl();
                    ((IstInputControl)control).InputControl.Visible = false;
                    ((IstInputControl)control).CurrencyControl.Visible = false;
                }
                else {
                    var prop = m_jt.SourceTemplate.GetTemplate(il.membername);
                    if (prop == null) return;
                    if (il.hidden) control = new PlanSummeControl() { Visible = false, Size = new Size(0, 0) }; else {
                        if (!string.IsNullOrEmpty(il.member2)) {
                            var extraprop = m_jt.SourceTemplate.GetTemplate(il.member2);
                            // Without an extra template the style stays default, and the line
                            // falls to the PlanSteuerControl branch below.
                            Evdavik.Formatting.numberstyle extranumberstyle = extraprop == null ? default(Evdavik.Formatting.numberstyle) : extraprop.NumberStyleFormat();
                            Evdavik.Formatting.numberstyle NumberStyle = prop.NumberStyleFormat();
                            // The extra control is used only for an existing, read-only,
                            // non-percent second member; a writeable or percent-styled one goes to
                            // the tax control.
                            if (extraprop != null && !extraprop.Writeable && extranumberstyle != Evdavik.Formatting.numberstyle.Prozent) {
                                control = new PlanExtraControl() {
                                    allownegative = il.allownegative,
                                    numberstyle = NumberStyle,
                                    extranumberstyle = extranumberstyle,
                                    extrareadonly = !extraprop.Writeable,
                                    JAMemberExtra = il.member2, MinValue = il.MinValue, MaxValue = il.MaxValue
                                };
                                ((PlanExtraControl)control).LabelExtra.Text = GetLabel(il.member2, il.label2);
                            }
                            else {
                                control = new PlanSteuerControl() {
                                    allownegative = il.allownegative,
                                    numberstyle = NumberStyle,
                                    JAMemberExtra = il.member2, MinValue = il.MinValue, MaxValue = il.MaxValue
                                };
                                // A computed main member (the tax from its rate) is shown only, as on a sum line.
                                if (!prop.Writeable) { ((PlanSteuerControl)control).InputControl.ReadOnly = true; ((PlanSteuerControl)control).ApplyButton.Visible = false; }
                                // With no template for the second member, the control keeps its
                                // own defaults for the extra style and read-only flag.
                                if (extraprop != null) {
                                    ((PlanSteuerControl)control).extranumberstyle = extranumberstyle;
                                    ((PlanSteuerControl)control).extrareadonly = !extraprop.Writeable;
                                }
                                ((PlanSteuerControl)control).LabelExtra.Text = GetLabel(il.member2, il.label2);
                            }
                        }
                        else if (!prop.Writeable) {
                            control = new PlanSummeControl();
                            ((PlanSummeControl)control).numberstyle = prop.NumberStyleFormat();
                        }
                        else if (il.withquote) {
                            control = new PlanQuoteControl(this) { allownegative = il.allownegative, numberstyle = prop.NumberStyleFormat(), MinValue = il.MinValue, MaxValue = il.MaxValue };
                            ((PlanQuoteControl)control).ApplyQuote.Click += new System.EventHandler(OnApplyQuote);
                        }
                        else if (il.membername == "zinsaufwendungen")
                            control = new PlanZinsControl() { allownegative = il.allownegative, numberstyle = prop.NumberStyleFormat(), MinValue = il.MinValue, MaxValue = il.MaxValue };
                        else
                            control = new PlanInputControl() { allownegative = il.allownegative, numberstyle = prop.NumberStyleFormat(), MinValue = il.MinValue, MaxValue = il.MaxValue };

                        ((IPlanControl)control).ForceDataToForm += new IPlanControl.ForceDataToFormEventHandler(OnForceDataToForm);
                        ((IPlanControl)control).ForceModifyMember += new IPlanControl.ForceModifyMemberEventHandler(OnForceModifyMember);
                    }
                }
                control.Label = GetLabel(il);
                control.ToControl().Enabled = !il.disabled;
                if (il.bold) control.ToControl().Font = new Font(control.ToControl().Font, FontStyle.Bold);
                if (!il.labelonly) control.JAMember = il.membername;
                // An explicit control name wins; otherwise the member name identifies the control.
                if (string.IsNullOrEmpty(il.controlname)) control.ToControl().Name = il.membername; else control.ToControl().Name = il.controlname;
                box.AddLine(control.ToControl(), control.ToControl().Height);
            }
            catch (Exception e) {
                _CentralServices.Console(Central.Instance).Prompt(String.Format("Error creating line {0} probably wrong inputform definition\r\n{1}", il.membername, e.Message), Evdavik.ConsoleCategory.General);
            }
        }
        /// <summary>
        /// GenericTopLine reads reference.Bottom, so the reference control is created and added
        /// before base.CreateBoxes builds the boxes.
        /// </summary>
        public override void CreateBoxes() {
            reference = new PlanReferenceControl() { Name = "Reference" };
            this.Controls.Add(reference);
            base.CreateBoxes();
        }
        #endregion
        #region VirtualMethods
        /// <summary>
        /// overridden to avoid generic implementation for inase plan
        /// </summary>
        public override void CreateTransferers(Evdavik.Transferer t, object container) {
            // The container must be a PropertyProvider, or the cast throws.
            container = new PropertyTransfer((Evdavik.Properties.PropertyProvider)container);
            foreach (GenericJABox ja in m_boxes) CreateTransferersC(ja, t, container);
        }
        /// <summary>
        /// Every bound control yields its main transfer. Tax and extra controls yield a second
        /// transfer for their extra member, so those lines bind two values.
        /// </summary>
        protected void CreateTransferersC(GenericJABox ja, Evdavik.Transferer t, Object container) {
            foreach (Object o in ja.Controls) {
                IJAControl b = o as IJAControl;
                if (b != null) t.add(b.CreateTransfer(container));
                PlanSteuerControl st = o as PlanSteuerControl;
                if (st != null) t.add(st.CreateExtraTransfer(container));
                PlanExtraControl pe = o as PlanExtraControl;
                if (pe != null) t.add(pe.CreateExtraTransfer(container));
            }
        }
        /// <summary>
        /// After data saved, transfers into data for change assessment
        /// </summary>
        public void CreateTransferersVorgaben(Evdavik.Transferer t, object container) {
            // Binds each control's reference field read-only to the given data, so plan and
            // reference values can be compared.
            container = new PropertyTransfer((Evdavik.Properties.PropertyProvider)container);
            foreach (GenericJABox ja in m_boxes) CreateTransferesVorgabenC(ja, t, container);
        }
        internal void CreateTransferesVorgabenC(GenericJABox j, Transferer t, object container) {
            // Controls without a member are skipped. Percent-styled plain inputs use the percent
            // transfer, and every other control shows the value as a plain double.
            foreach (IPlanControl b in j.Controls.OfType<IPlanControl>())
                if (!String.IsNullOrEmpty(b.JAMember)) {
                    PlanInputControl c = b as PlanInputControl;
                    if (c != null && c.numberstyle == Evdavik.Formatting.numberstyle.Prozent) t.add(new TransferReadonlyPercent(b.VorgabeControl, container, b.JAMember, null, false));
                    else t.add(new TransferReadOnlyDouble(b.VorgabeControl, container, b.JAMember, null));
                }
        }
        public override void DoLayout() {
            // One Graphics object measures the whole form and is disposed afterwards. The same
            // layout is applied to the reference control so both align.
            using (var g = this.CreateGraphics()) {
                var layout = new FormAlignLayout(g);
                layout.FormAlign(this);
                reference?.SetFormAlign(layout);
            }
        }
        #endregion
        #region auxiliary
        public delegate void ForceDataToFormEventHandler();
        public event ForceDataToFormEventHandler ForceDataToForm;
        public delegate void ForceFormToDataEventHandler(IPlanControl sender);
        public event ForceFormToDataEventHandler ForceFormToData;

        /// <summary>
        /// Points the reference transfer at the chosen year-end account and shows its values. Each
        /// quote control then recomputes its quote against that account's sales.
        /// </summary>
        private void JahresabschlussUebernehmen(Jahresabschluss jj) {
            if (VorgabeTransfer != null & jj != null) {
                VorgabeTransfer.SetContainer(new PropertyTransfer(jj));
                VorgabeTransfer.DataToForm();
                Double umsatz = jj.j("umsatz");
                foreach (GenericJABox ja in m_boxes)
                    foreach (var pq in ja.Controls.OfType<PlanQuoteControl>()) pq.ComputeQuote(umsatz);
            }
        }

        protected void OnApplyQuote(Object sender, EventArgs e) {
            ForceDataToForm?.Invoke();
        }

        /// <summary>
        /// Passes GrowItem the factor reference value × uu ÷ current plan value. For example,
        /// reference 200, uu 1.1 and plan 200 give 1.1. An item whose plan value is 0 is skipped,
        /// so no infinite factor is passed.
        /// </summary>
        protected void KeepQuote(Double uu, String item, Jahresabschluss reference) {
            if (Jahr.j(item) != 0) Jahr.GrowItem(item, reference.j(item) * uu / Jahr.j(item));
        }

        /// <summary>
        /// uu is new sales over reference sales, so 1100 against 1000 gives 1.1. Scaling happens
        /// only when reference sales are positive, and receivables from shareholders are copied
        /// unchanged when the template has that member.
        /// </summary>
        protected void KeepQuote(Jahresabschluss reference, Double umsatz) {
            var refumsatz = reference.j("umsatz");
            if (refumsatz > 0) {
                Double uu = umsatz / refumsatz;
                KeepQuote(uu, "materialaufwand", reference);
                KeepQuote(uu, "personalaufwand", reference);
                KeepQuote(uu, "sonstigeraufwand", reference);
                KeepQuote(uu, "vorratsvermoegen", reference);
                KeepQuote(uu, "forderungen", reference);
                if (m_jt.GetTemplate("ForderungenGegenGesellschafter") != null) Jahr.j("ForderungenGegenGesellschafter", reference.j("ForderungenGegenGesellschafter"));
                KeepQuote(uu, "verbindlichkeitenLuL", reference);
            }
            // Runs even without scaling. Negative bank liabilities raise liquid funds by their
            // amount rounded to cents: -50.125 gives ceil(-5012.5)/100 = -50.12, so liquid funds
            // grow by 50.12.
            if (Jahr.j("verbindlichkeitenBanken") < 0)
                Jahr.j("liquideMittel", Jahr.j("liquideMittel") - Math.Ceiling(Jahr.j("verbindlichkeitenBanken") * 100) / 100);
            ForceDataToForm?.Invoke();
        }

        /// <summary>
        /// Static hook shared by all plan forms. It is invoked with the plan year after a sales
        /// change and before the form reloads.
        /// </summary>
        public delegate void SchnellPlanungExtrasDelegate(Jahresabschluss pl);
        public static SchnellPlanungExtrasDelegate SchnellPlanungExtras;

        protected void OnForceDataToForm(IPlanControl sender) {
            ForceDataToForm?.Invoke();
        }
        protected void OnForceModifyMember(IPlanControl sender, String jamember, Double newvalue) {
            Data.j[jamember] = newvalue;
        }


        /// <summary>
        /// Without the switch the change proceeds silently. With it, the change proceeds only when
        /// the user answers OK.
        /// </summary>
        protected bool OnOverwriteWarning() {
            if (!OverwriteWarning)
                return true;
            else return _CentralServices.LocaleConsole(Central.Instance).Question("MsgBox.PlanManuellUeberschreiben",
					ConsoleResult.Cancel, ConsoleCategory.Powerblocks) == ConsoleResult.OK;
        }

        /// <summary>
        /// Overwrites the plan's double members with the reference, grows sales by 1 + percent, and
        /// rescales items to the new sales. It then splits the inventory change over the reference
        /// inventory shares: reference 30 and 70 with a change of 10 give 33 and 77. Without
        /// reference inventory, the whole change goes to semi-finished goods.
        /// </summary>
        protected void OnUmsatzAendern(Jahresabschluss @ref, double percent) {
            if (OnOverwriteWarning()) { //Abfrage Overwrite Warning
                @ref.CopyTo(Jahr, new System.Collections.Generic.List<System.Type> { typeof(double) });
                Jahr.GrowItem("umsatz", 1 + percent);
                KeepQuote(@ref, Jahr.j("umsatz"));
                double Vorraete = @ref.j("VorraeteHalbprodukte") + @ref.j("VorraeteFertigprodukte");
                if (Vorraete != 0) {
                    Jahr.j("VorraeteHalbprodukte", @ref.j("VorraeteHalbprodukte") + Jahr.j("bestandsveraenderungen") * @ref.j("VorraeteHalbprodukte") / Vorraete);
                    Jahr.j("VorraeteFertigprodukte", @ref.j("VorraeteFertigprodukte") + Jahr.j("bestandsveraenderungen") * @ref.j("VorraeteFertigprodukte") / Vorraete);
                }
                else
                    Jahr.j("VorraeteHalbprodukte", @ref.j("VorraeteHalbprodukte") + Jahr.j("bestandsveraenderungen"));
                // The hook runs before the reload, and UpdatePercent runs after it, so percent
                // displays use the refreshed values.
                SchnellPlanungExtras?.Invoke(Jahr);
                ForceDataToForm?.Invoke();
                UpdatePercent();
            } //Abfrage Overwrite Warning
        }

        /// <summary>
        /// Sets revenue to the given sales after copying the reference, then rescales items. The
        /// inventory increase over the reference, capped at the sales figure, moves from revenue to
        /// the inventory change: sales 1000 with an increase of 50 give revenue 950 and the
        /// inventory change raised by 50.
        /// </summary>
        protected void OnUmsatzFestlegen(Jahresabschluss @ref, double umsatz) {
            if (OnOverwriteWarning()) { //Abfrage Overwrite Warning
                @ref.CopyTo(Jahr, new System.Collections.Generic.List<System.Type> { typeof(double) });
                Jahr.GrowItem("umsatz", 0);
                Jahr.j("umsatzerloese", umsatz);
                KeepQuote(@ref, umsatz);
                double delta = Jahr.j("VorraeteHalbprodukte") - @ref.j("VorraeteHalbprodukte") + Jahr.j("VorraeteFertigprodukte") - @ref.j("VorraeteFertigprodukte");
                delta = Math.Min(delta, umsatz);
                Jahr.j("umsatzerloese", Jahr.j("umsatzerloese") - delta);
                Jahr.j("bestandsveraenderungen", Jahr.j("bestandsveraenderungen") + delta);
                SchnellPlanungExtras?.Invoke(Jahr);
                ForceDataToForm?.Invoke();
                UpdatePercent();
            } //Abfrage Overwrite Warning
        }

        /// <summary>
        /// Prozente aller Eingabefelder ändern
        /// </summary>
        public void ProzenteAendern(String prozente) {
            // After confirmation, each applicable control takes the same percentage and
            // recalculates, and the form reloads once at the end.
            if (OnOverwriteWarning()) {
                foreach (GenericJABox ja in m_boxes) ProzenteAendernC(ja, prozente);
                ForceDataToForm?.Invoke();
            }
        }

        internal void ProzenteAendernC(GenericJABox ja, String prozente) {
            foreach (Object o in ja.Controls) {
                PlanInputControl c = o as PlanInputControl;
                if (c != null) {
                    // Percentage-styled input lines are left alone, so a global change does not
                    // scale ratios; read-only lines (sums, a computed tax) follow their inputs.
                    if (c.numberstyle != Evdavik.Formatting.numberstyle.Prozent && !c.InputControl.ReadOnly) {
                        c.ProzentControl.Text = prozente;
                        c.UpdateResult();
                    }
                }
                else {
                    // Quote and interest controls take the percentage unconditionally. The else
                    // chain means a plain input control never reaches these checks.
                    PlanQuoteControl d = o as PlanQuoteControl;
                    if (d != null) {
                        d.ProzentControl.Text = prozente;
                        d.UpdateResult();
                    }
                    else {
                        PlanZinsControl e = o as PlanZinsControl;
                        if (e != null) {
                            e.ProzentControl.Text = prozente;
                            e.UpdateResult();
                        }
                    }
                }
            }
        }
        /// <summary>
        /// SetzeWahrung mt WaehrungV
        /// </summary>
        public override void SetCurrency(Evdavik.Formatting.INumberConvertible<Double> c) {
            // The reference control's currency label and new-sales field follow the form's
            // currency.
            if (reference != null) {
                reference.cur1.Text = c.unit();
                reference.NeuerUmsatz.NumberFormat = c;
            }
            base.SetCurrency(c);
        }
        /// <summary>
        /// Each plan control recomputes its own percentage display; the sales handlers call this
        /// after reloading the form.
        /// </summary>
        public void UpdatePercent() {
            foreach (GenericJABox ja in m_boxes) UpdatePercentC(ja);
        }
        internal void UpdatePercentC(Evdavik.BaseCtrl.GenericJABox ja) {
            foreach (var o in ja.Controls.OfType<IPlanControl>())
                o.UpdatePercent();
        }
        #endregion

    }
}
