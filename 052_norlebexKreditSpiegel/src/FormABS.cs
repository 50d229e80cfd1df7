/*
 * A WinForms control that edits one PhaseABS credit phase: its duration, its flexible interest
 * definition and its creditworthiness limit. Assigning Phase loads the phase's values into the
 * child controls. Later edits to the limit box and the duration control are written back into that
 * same phase object. Duration edits also raise DurationChanged.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using norlebex.Divers;

namespace norlebex.KreditSpiegel
{
	public class FormABS : UserControl, IPhaseControl, Evdavik.ICultureChanged
	{
		public event DurationChangedEventHandler DurationChanged;

		protected Evdavik.Formatting.numberstyle m_format;
		/// <summary>
		/// Stays null until Phase is assigned, and both edit handlers ignore input while it is
		/// null.
		/// </summary>
		protected PhaseABS m_phase = null;
		private Evdavik.BaseCtrl.PercentBox Bonitaetsgrenze;
		private norlebex.Divers.DurationControl Duration;
		private System.Windows.Forms.ErrorProvider ErrorProvider1;
		private FlexZinsControl FlexZins;
		private System.Windows.Forms.Label Label14;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Panel Panel1;
		private System.ComponentModel.IContainer components;

		public FormABS()
		{
			InitializeComponent();
			Evdavik.Basics.ResourceCulture.Handle(this);

			Duration.Text = "Ende";
			// Subscribed after InitializeComponent because the child controls only exist from that
			// point on.
			Bonitaetsgrenze.TextChanged += new EventHandler(Bonitaetsgrenze_TextChanged);
			Duration.DurationChanged += new DurationControl.DurationChangedEventHandler(Duration_DurationChanged);
		}

		private void Bonitaetsgrenze_TextChanged(object sender, EventArgs e)
		{
			if (m_phase != null)
			{
				double result;
				switch (m_format)
				{
					case Evdavik.Formatting.numberstyle.percent:
					Bonitaetsgrenze.GetDoubleValue(out result);
					m_phase.bonitaetsgrenze = result;
					break;

					default:
					Bonitaetsgrenze.GetDoubleValue(out result);
					m_phase.bonitaetsgrenze =result;
					break;
				}
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void Duration_DurationChanged()
		{
			// The phase length is updated before the event is raised, so subscribers see the new
			// length. The event still fires when no phase is set, and then passes null.
			if (m_phase != null)
				m_phase.TotalLength = Duration.Span;

			if (DurationChanged != null)
				DurationChanged(m_phase);
		}

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			ErrorProvider1 = new System.Windows.Forms.ErrorProvider(components);
			Panel1 = new System.Windows.Forms.Panel();
			Label2 = new System.Windows.Forms.Label();
			Label14 = new System.Windows.Forms.Label();
			Bonitaetsgrenze = new PercentBox();
			Duration = new DurationControl();
			FlexZins = new FlexZinsControl();
			((System.ComponentModel.ISupportInitialize)ErrorProvider1).BeginInit();
			Panel1.SuspendLayout();
			SuspendLayout();
			//
			//ErrorProvider1
			//
			ErrorProvider1.ContainerControl = this;
			//
			//Panel1
			//
			Panel1.Controls.Add(Label2);
			Panel1.Controls.Add(Label14);
			Panel1.Controls.Add(Bonitaetsgrenze);
			Panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			Panel1.Location = new System.Drawing.Point(0, 0);
			Panel1.Name = "Panel1";
			Panel1.Size = new System.Drawing.Size(652, 48);
			Panel1.TabIndex = 44;
			//
			//Label2
			//
			Label2.Location = new System.Drawing.Point(232, 8);
			Label2.Name = "Label2";
			Label2.Size = new System.Drawing.Size(84, 14);
			Label2.TabIndex = 45;
			Label2.Text = "Bonitätsgrenze";
			//
			//Label14
			//
			Label14.Location = new System.Drawing.Point(304, 26);
			Label14.Name = "Label14";
			Label14.Size = new System.Drawing.Size(88, 14);
			Label14.TabIndex = 47;
			Label14.Text = "(0,11%-20,44%)";
			//
			//Bonitaetsgrenze
			//
			Bonitaetsgrenze.ErrorProvider = ErrorProvider1;
			Bonitaetsgrenze.Location = new System.Drawing.Point(240, 24);
			Bonitaetsgrenze.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			Bonitaetsgrenze.MaxValue = 1e+100;
			Bonitaetsgrenze.MinValue = -1e+100;
			Bonitaetsgrenze.Name = "Bonitaetsgrenze";
			Bonitaetsgrenze.Size = new System.Drawing.Size(56, 20);
			Bonitaetsgrenze.TabIndex = 46;
			Bonitaetsgrenze.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			//
			//Duration
			//
			Duration.BackColor = System.Drawing.Color.Transparent;
			Duration.Location = new System.Drawing.Point(1, 1);
			Duration.Name = "Duration";
			Duration.Size = new System.Drawing.Size(220, 43);
			Duration.TabIndex = 38;
			//
			//FlexZins
			//
			FlexZins.BackColor = System.Drawing.Color.Transparent;
			FlexZins.Location = new System.Drawing.Point(394, 6);
			FlexZins.Name = "FlexZins";
			FlexZins.Size = new System.Drawing.Size(248, 40);
			FlexZins.TabIndex = 37;
			//
			//FormABS
			//
			BackColor = System.Drawing.Color.PapayaWhip;
			Controls.Add(Duration);
			Controls.Add(FlexZins);
			Controls.Add(Panel1);
			Name = "FormABS";
			Size = new System.Drawing.Size(652, 48);
			((System.ComponentModel.ISupportInitialize)ErrorProvider1).EndInit();
			Panel1.ResumeLayout(false);
			Panel1.PerformLayout();
			ResumeLayout(false);
		}

		public void OnCultureChanged()
		{
			// Only Label2 is re-translated here. Label14 keeps the text last given to setlabel.
			Evdavik.ILocalizeString tr = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			Label2.Text = tr["VC.Bonitätsgrenze"];
		}

		public void SetErrorProvider(System.Windows.Forms.ErrorProvider ep)
		{
			// Only FlexZins gets the supplied provider. Bonitaetsgrenze keeps reporting to
			// ErrorProvider1.
			FlexZins.SetErrorProvider(ep);
		}

		public void setlabel(string text,Evdavik.Formatting.numberstyle format)
		{
			Label14.Text = text;
			m_format = format;
		}

		public void SetStart(DateTime start)
		{
			Duration.StartReference = start;
		}

		public KreditPhase Phase
		{
			set
			{
				// A non-null KreditPhase that is not a PhaseABS throws InvalidCastException here.
				// A null value clears the phase and leaves the controls showing their old values.
				m_phase = (PhaseABS)value;
				if (m_phase != null)
				{
					Duration.Span = m_phase.TotalLength;
					FlexZins.Definition = m_phase.Zinssatz;
					switch (m_format)
					{
						case Evdavik.Formatting.numberstyle.percent:
						Bonitaetsgrenze.SetDoubleValue(m_phase.bonitaetsgrenze);
						break;

						default:
						Bonitaetsgrenze.SetDoubleValue(m_phase.bonitaetsgrenze);
						break;
					}
				}
			}

			get { return m_phase; }
		}
	}
}
