/*
 * Edits the final payment of a PhaseSchluss. Assigning Phase shows its Schlusstilgung in a
 * two-decimal currency box, and each text change writes the parsed amount back once a phase is
 * assigned. Reading Phase re-reads the box before returning, so the result matches the current
 * text. SetStart shows the start date, and OnCultureChanged re-translates both captions.
 */
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel
{
    public class FormSchlusszahlung : System.Windows.Forms.UserControl, IPhaseControl, Evdavik.ICultureChanged
	{
		private System.Windows.Forms.ErrorProvider ErrorProvider1;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Label Label6;
		private System.Windows.Forms.Panel Panel1;
		private Evdavik.BaseCtrl.DoubleBox Schlusszahlung;
		private System.Windows.Forms.Label StartLabel;
		private System.Windows.Forms.ToolTip ToolTip1;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
		protected PhaseSchluss m_kredit;
		public FormSchlusszahlung() {
			InitializeComponent();
			Evdavik.Basics.ResourceCulture.Handle(this);
			Schlusszahlung.TextChanged += new EventHandler(Schlusszahlung_TextChanged);
			}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public KreditPhase Phase { 
			// With no phase assigned the getter returns null and leaves the box untouched.
			get { if(m_kredit != null) {
					double d;
					Schlusszahlung.GetDoubleValue(out d);
					m_kredit.Schlusstilgung = d;
				}
				return m_kredit;
			}
			// A non-PhaseSchluss value makes the cast throw, and a null value fails on the next
			// line.
			set { m_kredit = (PhaseSchluss)value; 
				Schlusszahlung.SetDoubleValue(m_kredit.Schlusstilgung);
				}
		}
		
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.Schlusszahlung = new Evdavik.BaseCtrl.DoubleBox(){ErrorProvider = this.ErrorProvider1, Location = new System.Drawing.Point(120, 16), MaxValue = double.MaxValue, MinValue = double.MinValue, Name = "Schlusszahlung", TabIndex = 7, Text = "", TextAlign =  System.Windows.Forms.HorizontalAlignment.Right, NumberFormat = teldarel.common.currency.N2};
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// ErrorProvider1
			// 
			this.ErrorProvider1.DataMember = null;
			// 
			// Label6
			// 
			this.Label6 = new System.Windows.Forms.Label(){BackColor = System.Drawing.Color.Transparent, Location = new System.Drawing.Point(120, 1), Name = "Label6", Size = new System.Drawing.Size(100, 16), TabIndex = 12, Text = "Abschlusszahlung"};
			this.Label2 = new System.Windows.Forms.Label(){Location = new System.Drawing.Point(226, 6), Name = "Label2", Size = new System.Drawing.Size(342, 26), TabIndex = 14, Text = "Von der Restschuld abweichende Schlusszahlungen sind zulässig, eine entsprechende Vereinbarung mit der Bank wird vorausgesetzt."};
			this.StartLabel = new System.Windows.Forms.Label(){Location = new System.Drawing.Point(10, 16), Name = "StartLabel", Size = new System.Drawing.Size(100, 16), TabIndex = 15};
			this.Panel1 = new System.Windows.Forms.Panel(){Dock =  System.Windows.Forms.DockStyle.Fill, ForeColor = System.Drawing.Color.Brown, Name = "Panel1", Size = new System.Drawing.Size(580, 38), TabIndex = 16};
			// 
			// FormSchlusszahlung
			// 
			this.BackColor = System.Drawing.Color.AntiqueWhite;
			this.Controls.AddRange(new System.Windows.Forms.Control[]{this.StartLabel, this.Label2, this.Label6, this.Schlusszahlung, this.Panel1});
			this.Name = "FormSchlusszahlung";
			this.Size = new System.Drawing.Size(580, 38);
			this.ResumeLayout(false);
		}
		#endregion
	private void Schlusszahlung_TextChanged(object sender, System.EventArgs e) {
		if(m_kredit != null) {
			Schlusszahlung.GetDoubleValue(out double d);
			m_kredit.Schlusstilgung = d;
			}
		}
		public void SetStart(System.DateTime start) {
			// Display only: the current culture's short date pattern is used and the date is not
			// stored in the phase.
			StartLabel.Text = start.ToShortDateString();
			}

		public void SetErrorProvider(ErrorProvider ep) {
			Schlusszahlung.ErrorProvider = ep;
			}

		public void OnCultureChanged() {
			Evdavik.ICentralServiceProvider l_cs = Evdavik.Central.Instance;
			Evdavik.ILocalizeString l_l = Evdavik.Services._CentralServices.Translator(l_cs);
			Label6.Text = l_l["VC.Abschlusszahlung"];
			Label2.Text = l_l["VC.VonRestschuldAbweichendeSchlusszahlungenZulässig"];
		}

		public event DurationChangedEventHandler DurationChanged;
}}
