using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using System.ComponentModel;
using Evdavik.Documents;
using Evdavik.BasicApp;
using Evdavik.Controls;
using Evdavik.Basics;
using Evdavik;
using teldarel.data.erfolgspotentiale;
using Services = Evdavik.Services;

namespace norlebex.EP
{
	public class ErfolgspotentialPage : System.Windows.Forms.UserControl, ICultureChanged
	{
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.NumericUpDown EPGewicht0;
		internal System.Windows.Forms.NumericUpDown EPGewicht1;
		internal System.Windows.Forms.NumericUpDown EPGewicht2;
		internal System.Windows.Forms.GroupBox LGewichte;
		internal System.Windows.Forms.Label LWichtung0;
		internal System.Windows.Forms.Label LWichtung1;
		internal System.Windows.Forms.Label LWichtung2;
		private Erfolgspotential ep;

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

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.LGewichte = new System.Windows.Forms.GroupBox();
			this.EPGewicht2 = new System.Windows.Forms.NumericUpDown();
			this.EPGewicht1 = new System.Windows.Forms.NumericUpDown();
			this.EPGewicht0 = new System.Windows.Forms.NumericUpDown();
			this.LWichtung2 = new System.Windows.Forms.Label();
			this.LWichtung1 = new System.Windows.Forms.Label();
			this.LWichtung0 = new System.Windows.Forms.Label();
			this.LGewichte.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.EPGewicht2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.EPGewicht1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.EPGewicht0)).BeginInit();
			this.SuspendLayout();
			// 
			// LGewichte
			// 
			this.LGewichte.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                	this.EPGewicht2,
                                                                                	this.EPGewicht1,
                                                                                	this.EPGewicht0,
                                                                                	this.LWichtung2,
                                                                                	this.LWichtung1,
                                                                                	this.LWichtung0});
			this.LGewichte.Location = new System.Drawing.Point(6, 8);
			this.LGewichte.Name = "LGewichte";
			this.LGewichte.Size = new System.Drawing.Size(222, 100);
			this.LGewichte.TabIndex = 19;
			this.LGewichte.TabStop = false;
			this.LGewichte.Text = "Gewichtung Erfolgspotentiale";
			// 
			// EPGewicht2
			// 
			this.EPGewicht2.Location = new System.Drawing.Point(132, 72);
			this.EPGewicht2.Name = "EPGewicht2";
			this.EPGewicht2.Size = new System.Drawing.Size(52, 20);
			this.EPGewicht2.TabIndex = 5;
			this.EPGewicht2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// EPGewicht1
			// 
			this.EPGewicht1.Location = new System.Drawing.Point(132, 45);
			this.EPGewicht1.Name = "EPGewicht1";
			this.EPGewicht1.Size = new System.Drawing.Size(52, 20);
			this.EPGewicht1.TabIndex = 4;
			this.EPGewicht1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// EPGewicht0
			// 
			this.EPGewicht0.Location = new System.Drawing.Point(131, 20);
			this.EPGewicht0.Name = "EPGewicht0";
			this.EPGewicht0.Size = new System.Drawing.Size(53, 20);
			this.EPGewicht0.TabIndex = 3;
			this.EPGewicht0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// LWichtung2
			// 
			this.LWichtung2.Location = new System.Drawing.Point(21, 73);
			this.LWichtung2.Name = "LWichtung2";
			this.LWichtung2.Size = new System.Drawing.Size(100, 18);
			this.LWichtung2.TabIndex = 2;
			this.LWichtung2.Text = "sehr wichtig";
			// 
			// LWichtung1
			// 
			this.LWichtung1.Location = new System.Drawing.Point(21, 47);
			this.LWichtung1.Name = "LWichtung1";
			this.LWichtung1.Size = new System.Drawing.Size(100, 18);
			this.LWichtung1.TabIndex = 1;
			this.LWichtung1.Text = "wichtig";
			// 
			// LWichtung0
			// 
			this.LWichtung0.Location = new System.Drawing.Point(21, 22);
			this.LWichtung0.Name = "LWichtung0";
			this.LWichtung0.Size = new System.Drawing.Size(100, 18);
			this.LWichtung0.TabIndex = 0;
			this.LWichtung0.Text = "unwichtig";
			// 
			// ErfolgspotentialPage
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          	this.LGewichte});
			this.Name = "ErfolgspotentialPage";
			this.Size = new System.Drawing.Size(260, 142);
			this.LGewichte.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.EPGewicht2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.EPGewicht1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.EPGewicht0)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		public ErfolgspotentialPage( FormOptions form, Erfolgspotential ep )
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// tie into the Apply events for this page
			form.ApplyClicked += new ApplyClickedHandler( OnApply );

			// translate Strings now and on culture changed events
			ResourceCulture.Handle( this );

			// remember the success potentials; they are optional
			this.ep = ep;

			// success potentials optional
			if ( ep!= null )
			{
				// show the current weightings
				EPGewicht0.Value = (decimal)(ep.EPGewichte[0]);
				EPGewicht1.Value = (decimal)(ep.EPGewichte[1]);
				EPGewicht2.Value = (decimal)(ep.EPGewichte[2]);
			}
		}

		public void OnApply( bool bOK )
		{
			// success potentials optional
			if ( ep!= null )
			{
				// remember weightings
				ep.EPGewichte[0] = (float)EPGewicht0.Value;
				ep.EPGewichte[1] = (float)EPGewicht1.Value;
				ep.EPGewichte[2] = (float)EPGewicht2.Value;
			}

			return;
		}

		public void OnCultureChanged()
		{
			ILocalizeString LS = Services._CentralServices.Translator( Central.Instance );

			Text = LS[ "EP.Page" ];

			LWichtung0.Text = LS[ "EP.Wichtung0" ];
			LWichtung1.Text = LS[ "EP.Wichtung1" ];
			LWichtung2.Text = LS[ "EP.Wichtung2" ];

			LGewichte.Text = LS[ "EP.Gewichte" ];

			return;
		}
	}
}
