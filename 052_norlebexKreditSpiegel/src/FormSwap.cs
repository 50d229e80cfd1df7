/*
 * Edits a swap instrument in a user control with two matching groups, "Erträge" and "Zahlungen",
 * each holding a calendar, a payment interval, a reference rate and an in-arrears flag. The
 * instrument setter loads a Swap into Definition and every child control. Change handlers then
 * write single edits back into m_Swap. The getter takes the swap from Definition and copies both
 * rate definitions and both periods from the controls before returning it. The setter must run
 * before any user edit, because every change handler writes through m_Swap.
 */
namespace norlebex.KreditSpiegel {
using Divers;


    using Evdavik;
	using Evdavik.Basics;
using Evdavik.Services;
	// using Risk;
	using System;
	using System.Drawing;
	using System.Windows.Forms;


	/// <summary>
	///		Zusammenfassung für FormSwap.
	/// </summary>
	public class FormSwap : System.Windows.Forms.UserControl, IInstrumentControl, ICultureChanged {
		private System.Windows.Forms.Button ButtonDelete;
		private SwapDefControl1 Definition;
		private System.Windows.Forms.GroupBox ErtraegeBox;
		private norlebex.Divers.FlexZinsControl FlexZins;
		private norlebex.Divers.FlexZinsControl FlexZins2;
		private System.Windows.Forms.CheckBox InAreasFixing;
		private System.Windows.Forms.CheckBox InAreasFixing2;
		private System.Windows.Forms.ComboBox KalenderBox;
		private System.Windows.Forms.ComboBox KalenderBox2;
		private System.Windows.Forms.Label Label1;
		private System.Windows.Forms.Label Label11;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Label Label8;
		private ZahlungsweiseBox PeriodBox;
		private ZahlungsweiseBox PeriodBox2;
		private System.Windows.Forms.GroupBox ZahlungenBox;

		private System.ComponentModel.IContainer components;

		/// <summary>
		/// The swap being edited, shared by the instrument property and all change handlers; it is
		/// assigned only in the instrument getter and setter.
		/// </summary>
		protected norlebex.KreditSpiegel.Swap m_Swap;

		public FormSwap(){
			//Erforderlich für die Windows Form-Designerunterstützung
			InitializeComponent();

      ResourceCulture.Handle(this);

      // Handlers are attached after InitializeComponent has created the controls, so the
      // designer's layout code triggers none of them.
      ButtonDelete.Click += new EventHandler(ButtonDelete_Click);
			InAreasFixing.CheckedChanged += new EventHandler(InAreasFixing_CheckedChanged);
			InAreasFixing2.CheckedChanged += new EventHandler(InAreasFixing2_CheckedChanged);
			KalenderBox.SelectedIndexChanged += new EventHandler(KalenderBox_SelectedIndexChanged);
			KalenderBox2.SelectedIndexChanged += new EventHandler(KalenderBox2_SelectedIndexChanged);
			PeriodBox.SelectedIndexChanged += new EventHandler(PeriodBox_SelectedIndexChanged);
			PeriodBox2.SelectedIndexChanged += new EventHandler(PeriodBox2_SelectedIndexChanged);
		}

		private void ButtonDelete_Click(object sender, System.EventArgs e)
		{
			// Deletion is not handled here; the request goes to the instrument held by Definition.
			Definition.Instrument.OnDeleteRequested();
		}

		public Control Control(){
			return this;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InAreasFixing_CheckedChanged(object sender, System.EventArgs e)
		{
			// The Erträge group's flag is stored in InAreasFixingAbfluss.
			m_Swap.InAreasFixingAbfluss = ((CheckBox)sender).Checked;
		}

		private void InAreasFixing2_CheckedChanged(object sender, System.EventArgs e)
		{
			// The Zahlungen group's flag is stored in InAreasFixingOut.
			m_Swap.InAreasFixingOut = ((CheckBox)sender).Checked;
		}

		#region Vom Windows Form-Designer generierter Code		
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.ButtonDelete = new System.Windows.Forms.Button();
			this.Definition = new norlebex.KreditSpiegel.SwapDefControl1();
			this.ErtraegeBox = new System.Windows.Forms.GroupBox();
			this.InAreasFixing = new System.Windows.Forms.CheckBox();
			this.FlexZins = new norlebex.Divers.FlexZinsControl();
			this.Label11 = new System.Windows.Forms.Label();
			this.PeriodBox = new norlebex.KreditSpiegel.ZahlungsweiseBox();
			this.Label8 = new System.Windows.Forms.Label();
			this.KalenderBox = new System.Windows.Forms.ComboBox();
			this.ZahlungenBox = new System.Windows.Forms.GroupBox();
			this.InAreasFixing2 = new System.Windows.Forms.CheckBox();
			this.FlexZins2 = new norlebex.Divers.FlexZinsControl();
			this.Label1 = new System.Windows.Forms.Label();
			this.PeriodBox2 = new norlebex.KreditSpiegel.ZahlungsweiseBox();
			this.Label2 = new System.Windows.Forms.Label();
			this.KalenderBox2 = new System.Windows.Forms.ComboBox();
			this.ErtraegeBox.SuspendLayout();
			this.ZahlungenBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// ButtonDelete
			// 
			this.ButtonDelete.Image = ((System.Drawing.Image)(Properties.Resources.ButtonDelete));
			this.ButtonDelete.Location = new System.Drawing.Point(734, 10);
			this.ButtonDelete.Name = "ButtonDelete";
			this.ButtonDelete.Size = new System.Drawing.Size(28, 26);
			this.ButtonDelete.TabIndex = 30;
			// 
			// Definition
			// 
			this.Definition.kredit = null;
			this.Definition.Location = new System.Drawing.Point(2, 4);
			this.Definition.Name = "Definition";
			this.Definition.Size = new System.Drawing.Size(650, 42);
			this.Definition.TabIndex = 41;
			// 
			// ErtraegeBox
			// 
			this.ErtraegeBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.ErtraegeBox.Controls.Add(this.InAreasFixing);
			this.ErtraegeBox.Controls.Add(this.FlexZins);
			this.ErtraegeBox.Controls.Add(this.Label11);
			this.ErtraegeBox.Controls.Add(this.PeriodBox);
			this.ErtraegeBox.Controls.Add(this.Label8);
			this.ErtraegeBox.Controls.Add(this.KalenderBox);
			this.ErtraegeBox.Location = new System.Drawing.Point(200, 48);
			this.ErtraegeBox.Name = "ErtraegeBox";
			this.ErtraegeBox.Size = new System.Drawing.Size(670, 58);
			this.ErtraegeBox.TabIndex = 42;
			this.ErtraegeBox.TabStop = false;
			this.ErtraegeBox.Text = "Erträge";
			// 
			// InAreasFixing
			// 
			this.InAreasFixing.Location = new System.Drawing.Point(546, 14);
			this.InAreasFixing.Name = "InAreasFixing";
			this.InAreasFixing.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.InAreasFixing.Size = new System.Drawing.Size(114, 18);
			this.InAreasFixing.TabIndex = 33;
			this.InAreasFixing.Text = "in-Arrears Fixing";
			this.InAreasFixing.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			this.InAreasFixing.Visible = false;
			// 
			// FlexZins
			// 
			this.FlexZins.AutoSize = true;
			this.FlexZins.BackColor = System.Drawing.Color.Transparent;
			this.FlexZins.Location = new System.Drawing.Point(186, 14);
			this.FlexZins.Name = "FlexZins";
			this.FlexZins.Size = new System.Drawing.Size(337, 40);
			this.FlexZins.TabIndex = 38;
			this.FlexZins.TextString = "VC.Referenzzins";
			// 
			// Label11
			// 
			this.Label11.Location = new System.Drawing.Point(88, 14);
			this.Label11.Name = "Label11";
			this.Label11.Size = new System.Drawing.Size(92, 14);
			this.Label11.TabIndex = 36;
			this.Label11.Text = "Zahlungsintervall";
			// 
			// PeriodBox
			// 
			this.PeriodBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.PeriodBox.Location = new System.Drawing.Point(88, 30);
			this.PeriodBox.Name = "PeriodBox";
			this.PeriodBox.Size = new System.Drawing.Size(96, 21);
			this.PeriodBox.TabIndex = 35;
			// 
			// Label8
			// 
			this.Label8.Location = new System.Drawing.Point(8, 14);
			this.Label8.Name = "Label8";
			this.Label8.Size = new System.Drawing.Size(72, 14);
			this.Label8.TabIndex = 34;
			this.Label8.Text = "Kalender";
			// 
			// KalenderBox
			// 
			this.KalenderBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.KalenderBox.Items.AddRange(new object[] {
            "Act/Act",
            "Act/360",
            "Act/365",
            "30/360"});
			this.KalenderBox.Location = new System.Drawing.Point(8, 30);
			this.KalenderBox.Name = "KalenderBox";
			this.KalenderBox.Size = new System.Drawing.Size(78, 21);
			this.KalenderBox.TabIndex = 33;
			// 
			// ZahlungenBox
			// 
			this.ZahlungenBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.ZahlungenBox.Controls.Add(this.InAreasFixing2);
			this.ZahlungenBox.Controls.Add(this.FlexZins2);
			this.ZahlungenBox.Controls.Add(this.Label1);
			this.ZahlungenBox.Controls.Add(this.PeriodBox2);
			this.ZahlungenBox.Controls.Add(this.Label2);
			this.ZahlungenBox.Controls.Add(this.KalenderBox2);
			this.ZahlungenBox.Location = new System.Drawing.Point(200, 111);
			this.ZahlungenBox.Name = "ZahlungenBox";
			this.ZahlungenBox.Size = new System.Drawing.Size(670, 57);
			this.ZahlungenBox.TabIndex = 43;
			this.ZahlungenBox.TabStop = false;
			this.ZahlungenBox.Text = "Zahlungen";
			// 
			// InAreasFixing2
			// 
			this.InAreasFixing2.Location = new System.Drawing.Point(546, 14);
			this.InAreasFixing2.Name = "InAreasFixing2";
			this.InAreasFixing2.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.InAreasFixing2.Size = new System.Drawing.Size(114, 18);
			this.InAreasFixing2.TabIndex = 33;
			this.InAreasFixing2.Text = "in-Arrears Fixing";
			this.InAreasFixing2.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			this.InAreasFixing2.Visible = false;
			// 
			// FlexZins2
			// 
			this.FlexZins2.AutoSize = true;
			this.FlexZins2.BackColor = System.Drawing.Color.Transparent;
			this.FlexZins2.Location = new System.Drawing.Point(186, 14);
			this.FlexZins2.Name = "FlexZins2";
			this.FlexZins2.Size = new System.Drawing.Size(337, 40);
			this.FlexZins2.TabIndex = 38;
			this.FlexZins2.TextString = "VC.Referenzzins";
			// 
			// Label1
			// 
			this.Label1.Location = new System.Drawing.Point(88, 14);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(92, 14);
			this.Label1.TabIndex = 36;
			this.Label1.Text = "Zahlungsintervall";
			// 
			// PeriodBox2
			// 
			this.PeriodBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.PeriodBox2.Location = new System.Drawing.Point(88, 30);
			this.PeriodBox2.Name = "PeriodBox2";
			this.PeriodBox2.Size = new System.Drawing.Size(96, 21);
			this.PeriodBox2.TabIndex = 35;
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(8, 14);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(72, 14);
			this.Label2.TabIndex = 34;
			this.Label2.Text = "Kalender";
			// 
			// KalenderBox2
			// 
			this.KalenderBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.KalenderBox2.Items.AddRange(new object[] {
            "Act/Act",
            "Act/360",
            "Act/365",
            "30/360"});
			this.KalenderBox2.Location = new System.Drawing.Point(8, 30);
			this.KalenderBox2.Name = "KalenderBox2";
			this.KalenderBox2.Size = new System.Drawing.Size(78, 21);
			this.KalenderBox2.TabIndex = 33;
			// 
			// FormSwap
			// 
			this.BackColor = System.Drawing.Color.PaleTurquoise;
			this.Controls.Add(this.ZahlungenBox);
			this.Controls.Add(this.ErtraegeBox);
			this.Controls.Add(this.Definition);
			this.Controls.Add(this.ButtonDelete);
			this.Name = "FormSwap";
			this.Size = new System.Drawing.Size(894, 173);
			this.ErtraegeBox.ResumeLayout(false);
			this.ErtraegeBox.PerformLayout();
			this.ZahlungenBox.ResumeLayout(false);
			this.ZahlungenBox.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		private void KalenderBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The chosen text, for example "Act/360", is stored unchanged as the swap's calendar.
			m_Swap.Kalender=(string)KalenderBox.SelectedItem;
		}

		private void KalenderBox2_SelectedIndexChanged(object sender, System.EventArgs e)
		{
      m_Swap.KalenderOut=(string)KalenderBox2.SelectedItem;
		}

    public void OnCultureChanged() {
      // Replaces the designer's German captions with translations looked up by "VC." keys; both
      // groups share the interval and calendar keys.
      ILocalizeString trans=Evdavik.Services._CentralServices.Translator(Central.Instance);
	  ErtraegeBox.Text = trans["VC.Ertraege"];
	  InAreasFixing.Text = trans["VC.InArrearsFixing"];
	  Label11.Text = trans["VC.Zahlungsintervall"];
	  Label8.Text = trans["VC.Kalender"];
	  ZahlungenBox.Text = trans["VC.Zahlungen"];
	  Label1.Text = trans["VC.Zahlungsintervall"];
	  Label2.Text = trans["VC.Kalender"];
    }

		private void PeriodBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			m_Swap.PeriodInMonths=PeriodBox.PeriodInMonths;
		}

		private void PeriodBox2_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			m_Swap.PeriodInMonthsOut = PeriodBox2.PeriodInMonths;
		}

		/// <summary>
		/// The same ErrorProvider is passed to Definition and both rate controls, so their errors
		/// show through one provider.
		/// </summary>
		public void SetErrorProvider(ErrorProvider ep){
			Definition.SetErrorProvider(ep);
			FlexZins.SetErrorProvider(ep);
			FlexZins2.SetErrorProvider(ep);
		}

    #region IInstrumentControl Member

    public BaseInstrument instrument
    {
      get { 
        // m_Swap is replaced by whatever Definition currently holds; calendars and in-arrears
        // flags are not copied here and reach the swap only through the change handlers.
        m_Swap=Definition.Instrument;
        m_Swap.SwapZins=FlexZins.Definition;
				m_Swap.PeriodInMonths = PeriodBox.PeriodInMonths;
				m_Swap.SwapZinsOut=FlexZins2.Definition;
				m_Swap.PeriodInMonthsOut = PeriodBox2.PeriodInMonths;
        return m_Swap; }
      set { 
        Definition.Instrument=(Swap)value;
				// m_Swap is assigned before the controls are filled, because setting SelectedItem,
				// PeriodInMonths and Checked raises change events whose handlers write into
				// m_Swap.
				m_Swap = (Swap)value;
        FlexZins.Definition = m_Swap.SwapZins;
        FlexZins2.Definition = m_Swap.SwapZinsOut;
				KalenderBox.SelectedItem = m_Swap.Kalender;
				PeriodBox.PeriodInMonths = m_Swap.PeriodInMonths;
        InAreasFixing.Checked = m_Swap.InAreasFixingAbfluss;
				KalenderBox2.SelectedItem = m_Swap.KalenderOut;
				PeriodBox2.PeriodInMonths = m_Swap.PeriodInMonthsOut;
        InAreasFixing2.Checked = m_Swap.InAreasFixingOut;
      }
    }

    /// <summary>
    /// Passes straight through to Definition; this control keeps no credit of its own.
    /// </summary>
    public BaseKredit Kredit
    {
      get
      {
        return Definition.kredit;
      }
      set
      {
        Definition.kredit = value;
      }
    }
    #endregion
  }
}
