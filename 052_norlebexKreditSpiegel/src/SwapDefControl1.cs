/*
 * A Windows Forms control for editing a Swap instrument's description, purchase, effective and end
 * dates, settlement choice, in-arrears flag and currency. Setting Instrument copies the swap into
 * the controls. Each control's Validated handler writes its value back into that same object, and
 * the Instrument getter copies the text and both check states once more before returning it.
 * Setting kredit subscribes to that credit's Modified event, and OnKreditChanged enables the
 * settlement panel only while the credit's currency differs from the swap's. Instrument must be
 * assigned before any control is validated, because the handlers use m_instrument without a null
 * check.
 */
using norlebex.Divers;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Services;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel
{
    /// <summary>
    /// Summary description for SwapDefControl1.
    /// </summary>
    public class SwapDefControl1 : UserControl, ICultureChanged
    {
        private TextBox Bezeichnung;
        private RadioButton ButtonAlles;
        private RadioButton ButtonZinsonly;
        private DateTimePicker DateTimeAnfang;
        private DateTimePicker DateTimeEffektiv;
        private DateTimePicker DateTimeEnde;
        private CheckBox InAreasFixingZufluss;
        private Label Label10;
        private Label Label2;
        private Label Label4;
        private Label Label5;
        private Label Label6;
        private Label LabelTyp;
        private Panel PanelAbrechnung;
        private WaehrungBox WaehrungBox;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// The swap being edited. The setter changes this object in place.
        /// </summary>
        protected Swap m_instrument;
        /// <summary>
        /// The credit whose Modified event this control subscribes to. It is unsubscribed when
        /// replaced and in Dispose.
        /// </summary>
        protected BaseKredit m_kredit;

        public SwapDefControl1()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
            Evdavik.Basics.ResourceCulture.Handle(this);

            // These handlers run on Validated, so an edit reaches the swap only when focus leaves
            // the control and validation succeeds. Only ButtonAlles has a handler, which covers
            // both radio buttons because AbrechnungAll is read from ButtonAlles.Checked alone.
            WaehrungBox.Validated += new EventHandler(WaehrungBox_SelectedIndexChanged);
            InAreasFixingZufluss.Validated += new EventHandler(InAreasFixing_CheckedChanged);
            DateTimeEffektiv.Validated += new EventHandler(DateTimeEffektiv_Validated);
            DateTimeEnde.Validated += new EventHandler(DateTimeEnde_Validated);
            DateTimeAnfang.Validated += new EventHandler(DateTimeAnfang_Validated);
            ButtonAlles.Validated += new EventHandler(ButtonZinsonly_CheckedChanged);
            Bezeichnung.Validated += new EventHandler(Bezeichnung_TextChanged);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public Swap Instrument
        {
            // Re-reads the text and both check states so that edits still waiting for Validated
            // are not lost. The dates and the currency come only from the Validated handlers.
            get
            {
                m_instrument.Bezeichnung = Bezeichnung.Text;
                m_instrument.AbrechnungAll = ButtonAlles.Checked;
                m_instrument.InAreasFixingZufluss = InAreasFixingZufluss.Checked;
                return m_instrument;
            }
            set
            {
                m_instrument = value;
                Bezeichnung.Text = m_instrument.Bezeichnung;
                // DateTimePicker.Value rejects dates below its minimum. An unset DateTime is below
                // it, so the swap's own date is replaced with the current time before it is shown.
                if (DateTime.Compare(m_instrument.Kaufdatum, DateTimePicker.MinDateTime) < 0)
                    m_instrument.Kaufdatum = DateTime.Now;
                DateTimeAnfang.Value = m_instrument.Kaufdatum;
                if (DateTime.Compare(m_instrument.AnfangWirkung, DateTimePicker.MinDateTime) < 0)
                    m_instrument.AnfangWirkung = DateTime.Now;
                DateTimeEffektiv.Value = m_instrument.AnfangWirkung;
                if (DateTime.Compare(m_instrument.Ende, DateTimePicker.MinDateTime) < 0)
                    m_instrument.Ende = DateTime.Now;
                DateTimeEnde.Value = m_instrument.Ende;
                // Both radio buttons are set explicitly: AbrechnungAll true checks Alles, and
                // false checks Zinsen.
                ButtonAlles.Checked = value.AbrechnungAll;
                ButtonZinsonly.Checked = !value.AbrechnungAll;
                InAreasFixingZufluss.Checked = value.InAreasFixingZufluss;
                WaehrungBox.SelectedValue = value.Waehrung;
                // Refreshes the panel's enabled state when a credit is already attached.
                if (value != null & m_kredit != null)
                    OnKreditChanged(m_kredit);
            }
        }

        public BaseKredit kredit
        {
            set
            {
                // Detaches from the previous credit so it stops calling into this control.
                // Removing with a new delegate works because delegates compare equal by target and
                // method.
                if (m_kredit != null)
                    m_kredit.Modified -= new BaseKredit.ModifiedEventHandler(OnKreditChanged);
                m_kredit = value;
                if (m_kredit != null)
                {
                    m_kredit.Modified += new BaseKredit.ModifiedEventHandler(OnKreditChanged);
                    // When the swap is already known, the panel state is computed at once instead
                    // of waiting for the credit's next Modified event.
                    if (m_instrument != null)
                        OnKreditChanged(m_kredit);
                }
            }

            get
            {
                return m_kredit;
            }
        }

        /// <summary>
        /// Lets a caller set the header label's caption through Text. OnCultureChanged overwrites
        /// that label again.
        /// </summary>
        public override string Text
        {
            get => LabelTyp.Text;
            set => LabelTyp.Text = value;
        }

        private void Bezeichnung_TextChanged(object sender, EventArgs e)
        {
            m_instrument.Bezeichnung = Bezeichnung.Text;
        }

        private void ButtonZinsonly_CheckedChanged(object sender, EventArgs e)
        {
            m_instrument.AbrechnungAll = ButtonAlles.Checked;
            // Unlike the other handlers, this one also calls OnModified on the swap after storing
            // the value.
            m_instrument.OnModified();
        }

        private void DateTimeAnfang_Validated(object sender, EventArgs e)
        {
            m_instrument.Kaufdatum = DateTimeAnfang.Value;
        }

        private void DateTimeEffektiv_Validated(object sender, EventArgs e)
        {
            m_instrument.AnfangWirkung = DateTimeEffektiv.Value;
        }

        private void DateTimeEnde_Validated(object sender, EventArgs e)
        {
            m_instrument.Ende = DateTimeEnde.Value;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Unsubscribes so the credit no longer holds a reference to the disposed control.
                if (m_kredit != null)
                    m_kredit.Modified -= new BaseKredit.ModifiedEventHandler(OnKreditChanged);
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InAreasFixing_CheckedChanged(object sender, EventArgs e)
        {
            m_instrument.InAreasFixingZufluss = InAreasFixingZufluss.Checked;
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ButtonAlles = new RadioButton();
            ButtonZinsonly = new RadioButton();
            Label10 = new Label();
            DateTimeEffektiv = new DateTimePicker();
            Label6 = new Label();
            DateTimeEnde = new DateTimePicker();
            Label5 = new Label();
            DateTimeAnfang = new DateTimePicker();
            Label4 = new Label();
            LabelTyp = new Label();
            Bezeichnung = new TextBox();
            InAreasFixingZufluss = new CheckBox();
            WaehrungBox = new norlebex.Divers.WaehrungBox();
            Label2 = new Label();
            PanelAbrechnung = new Panel();
            PanelAbrechnung.SuspendLayout();
            SuspendLayout();
            // 
            // ButtonAlles
            // 
            ButtonAlles.Location = new System.Drawing.Point(144, 0);
            ButtonAlles.Name = "ButtonAlles";
            ButtonAlles.Size = new System.Drawing.Size(44, 16);
            ButtonAlles.TabIndex = 53;
            ButtonAlles.Text = "Alles";
            // 
            // ButtonZinsonly
            // 
            ButtonZinsonly.Location = new System.Drawing.Point(80, 0);
            ButtonZinsonly.Name = "ButtonZinsonly";
            ButtonZinsonly.Size = new System.Drawing.Size(60, 16);
            ButtonZinsonly.TabIndex = 52;
            ButtonZinsonly.Text = "Zinsen";
            // 
            // Label10
            // 
            Label10.Location = new System.Drawing.Point(0, 0);
            Label10.Name = "Label10";
            Label10.Size = new System.Drawing.Size(68, 16);
            Label10.TabIndex = 51;
            Label10.Text = "Abrechnung:";
            // 
            // DateTimeEffektiv
            // 
            DateTimeEffektiv.Format = DateTimePickerFormat.Short;
            DateTimeEffektiv.Location = new System.Drawing.Point(198, 20);
            DateTimeEffektiv.Name = "DateTimeEffektiv";
            DateTimeEffektiv.Size = new System.Drawing.Size(80, 20);
            DateTimeEffektiv.TabIndex = 49;
            // 
            // Label6
            // 
            Label6.Location = new System.Drawing.Point(200, 2);
            Label6.Name = "Label6";
            Label6.Size = new System.Drawing.Size(76, 16);
            Label6.TabIndex = 48;
            Label6.Text = "Effektivdatum";
            // 
            // DateTimeEnde
            // 
            DateTimeEnde.Format = DateTimePickerFormat.Short;
            DateTimeEnde.Location = new System.Drawing.Point(282, 20);
            DateTimeEnde.Name = "DateTimeEnde";
            DateTimeEnde.Size = new System.Drawing.Size(80, 20);
            DateTimeEnde.TabIndex = 47;
            // 
            // Label5
            // 
            Label5.Location = new System.Drawing.Point(284, 2);
            Label5.Name = "Label5";
            Label5.Size = new System.Drawing.Size(76, 16);
            Label5.TabIndex = 46;
            Label5.Text = "Ende";
            // 
            // DateTimeAnfang
            // 
            DateTimeAnfang.Format = DateTimePickerFormat.Short;
            DateTimeAnfang.Location = new System.Drawing.Point(112, 20);
            DateTimeAnfang.Name = "DateTimeAnfang";
            DateTimeAnfang.Size = new System.Drawing.Size(80, 20);
            DateTimeAnfang.TabIndex = 45;
            // 
            // Label4
            // 
            Label4.Location = new System.Drawing.Point(114, 2);
            Label4.Name = "Label4";
            Label4.Size = new System.Drawing.Size(76, 16);
            Label4.TabIndex = 44;
            Label4.Text = "Kaufdatum";
            // 
            // LabelTyp
            // 
            LabelTyp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            LabelTyp.Location = new System.Drawing.Point(6, 2);
            LabelTyp.Name = "LabelTyp";
            LabelTyp.Size = new System.Drawing.Size(100, 16);
            LabelTyp.TabIndex = 41;
            LabelTyp.Text = "Bezeichnung";
            // 
            // Bezeichnung
            // 
            Bezeichnung.Location = new System.Drawing.Point(4, 20);
            Bezeichnung.Name = "Bezeichnung";
            Bezeichnung.Size = new System.Drawing.Size(100, 20);
            Bezeichnung.TabIndex = 40;
            // 
            // InAreasFixingZufluss
            // 
            InAreasFixingZufluss.Location = new System.Drawing.Point(458, 24);
            InAreasFixingZufluss.Name = "InAreasFixingZufluss";
            InAreasFixingZufluss.Size = new System.Drawing.Size(160, 16);
            InAreasFixingZufluss.TabIndex = 54;
            InAreasFixingZufluss.Text = "in-Arrears Fixing (Zufluss)";
            InAreasFixingZufluss.Visible = false;
            // 
            // WaehrungBox
            // 
            WaehrungBox.DropDownStyle = ComboBoxStyle.DropDownList;
            WaehrungBox.Location = new System.Drawing.Point(366, 19);
            WaehrungBox.Name = "WaehrungBox";
            WaehrungBox.Size = new System.Drawing.Size(82, 21);
            WaehrungBox.TabIndex = 55;
            // 
            // Label2
            // 
            Label2.Location = new System.Drawing.Point(366, 2);
            Label2.Name = "Label2";
            Label2.Size = new System.Drawing.Size(76, 16);
            Label2.TabIndex = 56;
            Label2.Text = "Währung";
            // 
            // PanelAbrechnung
            // 
            PanelAbrechnung.Controls.Add(ButtonZinsonly);
            PanelAbrechnung.Controls.Add(ButtonAlles);
            PanelAbrechnung.Controls.Add(Label10);
            PanelAbrechnung.Location = new System.Drawing.Point(458, 2);
            PanelAbrechnung.Name = "PanelAbrechnung";
            PanelAbrechnung.Size = new System.Drawing.Size(200, 16);
            PanelAbrechnung.TabIndex = 57;
            // 
            // SwapDefControl1
            // 
            Controls.Add(PanelAbrechnung);
            Controls.Add(WaehrungBox);
            Controls.Add(Label2);
            Controls.Add(InAreasFixingZufluss);
            Controls.Add(DateTimeEffektiv);
            Controls.Add(Label6);
            Controls.Add(DateTimeEnde);
            Controls.Add(Label5);
            Controls.Add(DateTimeAnfang);
            Controls.Add(Label4);
            Controls.Add(LabelTyp);
            Controls.Add(Bezeichnung);
            Name = "SwapDefControl1";
            Size = new System.Drawing.Size(664, 42);
            PanelAbrechnung.ResumeLayout(false);
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion Component Designer generated code

        /// <summary>
        /// Replaces the designer's captions with translated strings looked up by "VC." keys. This
        /// includes LabelTyp, so a caption set through Text is lost.
        /// </summary>
        public void OnCultureChanged()
        {
            ILocalizeString ls = _CentralServices.Translator(Central.Instance);
            ButtonAlles.Text = ls["VC.Alles"];
            ButtonZinsonly.Text = ls["VC.Zinsen"];
            Label10.Text = ls["VC.Abrechnung"];
            Label6.Text = ls["VC.Effektivdatum"];
            Label5.Text = ls["VC.Ende"];
            Label4.Text = ls["VC.Kaufdatum"];
            LabelTyp.Text = ls["VC.Bezeichnung"];
            Label2.Text = ls["VC.Waehrung"];
        }

        public void OnKreditChanged(BaseKredit kredit)
        {
            if (m_instrument == null)
                return;
            // Example: credit in EUR and swap in USD enables the settlement panel, while EUR for
            // both disables it.
            PanelAbrechnung.Enabled = kredit.waehrung != m_instrument.Waehrung;
        }

        public void SetErrorProvider(ErrorProvider EP)
        {
        }

        private void WaehrungBox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Stores the selection cast to string, then recomputes the panel because the
            // comparison in OnKreditChanged depends on the swap's currency.
            m_instrument.Waehrung = (string)WaehrungBox.SelectedValue;
            if (m_kredit != null)
                OnKreditChanged(m_kredit);
        }
    }
}
