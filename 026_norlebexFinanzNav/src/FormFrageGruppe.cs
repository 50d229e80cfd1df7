// using Elements.Table;
using Evdavik.BaseCtrl;
using System.Collections.Generic;

// using Evdavik.Data;


using System.ComponentModel;
using System.Windows.Forms;
// using Evdavik.Docs;
using norlebex.FinanzNav.definition;

namespace norlebex.FinanzNav
{
		/// <summary>
		/// User control showing one question group: its number, title, question texts one per line,
		/// and five radio buttons scored 1 to 5 under the labels ++, +, o, - and --.
		/// </summary>
		public class FormFrageGruppe : BaseControl
	 {
			/// <summary>
			/// Maps each radio button to its score; check reads or sets the selected score, with -1
			/// for none.
			/// </summary>
			protected RadioCollection<int> r;

		#region " Windows Form Designer generated code "

			public FormFrageGruppe(FrageGruppe grp) : base()
			{

				//Dieser Aufruf ist für den Windows Form-Designer erforderlich.
				this.InitializeComponent();

			//Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
			Left = 2;

			this.nr               = grp.nr;
			this.Frage.Text       = grp.nr;
			this.Titel.Text       = grp.bezeichnung;
			// Top docking stacks several group controls one under another in their parent.
			this.Dock             = DockStyle.Top;
			r                     = new RadioCollection<int>();

			r.add(RadioButton1, 1);
			r.add(RadioButton2, 2);
			r.add(RadioButton3, 3);
			r.add(RadioButton4, 4);
			r.add(RadioButton5, 5);
			List<string> l        = new List<string>();
			foreach (var f in grp.fragen)
			{
				l.Add(f.titel);
			}
			Contents.Text         = string.Join("\r\n", l.ToArray());
			// Each question line gets 14 px. With 3 questions Contents spans 54 to 96, the group
			// box ends at 100 and the control at 104.
			Contents.Height       = l.Count * 14;
			GroupBox1.Height      = Contents.Bottom + 4;
			this.Height           = GroupBox1.Bottom + 4;

				this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
				BackColor = System.Drawing.Color.FromArgb(173, 214, 247);
			}
			public string nr { get; private set; }
			public antwort[] antworten
			{
				get
				{
					// A group yields a single answer under the group's own number with the
					// selected score, not one answer per question.
					return new antwort[] { new antwort(nr, r.check) };
				}
				set
				{
					// Only entries matching this group's number apply, and the last one wins. A
					// null input or no match clears the selection to -1.
					bool found = false;
					if (value != null)
					{
						foreach (var v in value)
						{
							if (v.nr != nr) continue;
							found = true;
							r.check = v.Antwort;
						}
					}
					if (!found)
						r.check = -1;
				}
			}


		//UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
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

		//Für den Windows Form-Designer erforderlich
		private System.ComponentModel.IContainer components = null;

		//Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
		//Sie kann mit dem Windows Form-Designer geändert werden.
		//Die Verwendung des Codeeditors ist nicht möglich.
			protected System.Windows.Forms.GroupBox GroupBox1;
			internal System.Windows.Forms.Label Contents;
			internal System.Windows.Forms.Panel Panel1;
			internal System.Windows.Forms.RadioButton RadioButton5;
			internal System.Windows.Forms.RadioButton RadioButton4;
			internal System.Windows.Forms.RadioButton RadioButton3;
			internal System.Windows.Forms.RadioButton RadioButton2;
			internal System.Windows.Forms.RadioButton RadioButton1;
			internal System.Windows.Forms.Panel Panel2;
			internal System.Windows.Forms.Label Label4;
			internal System.Windows.Forms.Label Label5;
			internal System.Windows.Forms.Label Label3;
			internal System.Windows.Forms.Label Label2;
			internal System.Windows.Forms.Label Label1;
			public System.Windows.Forms.Label Frage;
			public System.Windows.Forms.Label Titel;

		/// <summary>
		/// The label row (y 11) sits above the radio row (y 29); both are anchored top-right at x
		/// 253 with x offsets starting at 10, so each button lines up under its label.
		/// </summary>
		private void InitializeComponent()
		{
			this.GroupBox1 = new System.Windows.Forms.GroupBox();
			this.Contents = new System.Windows.Forms.Label();
			this.Panel1 = new System.Windows.Forms.Panel();
			this.RadioButton5 = new System.Windows.Forms.RadioButton();
			this.RadioButton4 = new System.Windows.Forms.RadioButton();
			this.RadioButton3 = new System.Windows.Forms.RadioButton();
			this.RadioButton2 = new System.Windows.Forms.RadioButton();
			this.RadioButton1 = new System.Windows.Forms.RadioButton();
			this.Panel2 = new System.Windows.Forms.Panel();
			this.Label4 = new System.Windows.Forms.Label();
			this.Label5 = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.Frage = new System.Windows.Forms.Label();
			this.Titel = new System.Windows.Forms.Label();
			this.GroupBox1.SuspendLayout();
			this.Panel1.SuspendLayout();
			this.Panel2.SuspendLayout();
			this.SuspendLayout();
			//
			//GroupBox1
			//
			this.GroupBox1.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.GroupBox1.BackColor = System.Drawing.Color.Transparent;
			this.GroupBox1.Controls.Add(this.Contents);
			this.GroupBox1.Controls.Add(this.Panel1);
			this.GroupBox1.Controls.Add(this.Panel2);
			this.GroupBox1.Controls.Add(this.Frage);
			this.GroupBox1.Controls.Add(this.Titel);
			this.GroupBox1.Location = new System.Drawing.Point(0, 0);
			this.GroupBox1.Name = "GroupBox1";
			this.GroupBox1.Size = new System.Drawing.Size(392, 88);
			this.GroupBox1.TabIndex = 1;
			this.GroupBox1.TabStop = false;
			//
			//Contents
			//
			this.Contents.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.Contents.Location = new System.Drawing.Point(10, 54);
			this.Contents.Name = "Contents";
			this.Contents.Size = new System.Drawing.Size(373, 23);
			this.Contents.TabIndex = 7;
			//
			//Panel1
			//
			this.Panel1.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right);
			this.Panel1.BackColor = System.Drawing.Color.Transparent;
			this.Panel1.Controls.Add(this.RadioButton5);
			this.Panel1.Controls.Add(this.RadioButton4);
			this.Panel1.Controls.Add(this.RadioButton3);
			this.Panel1.Controls.Add(this.RadioButton2);
			this.Panel1.Controls.Add(this.RadioButton1);
			this.Panel1.Location = new System.Drawing.Point(253, 29);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(131, 16);
			this.Panel1.TabIndex = 6;
			//
			//RadioButton5
			//
			this.RadioButton5.Location = new System.Drawing.Point(110, 2);
			this.RadioButton5.Name = "RadioButton5";
			this.RadioButton5.Size = new System.Drawing.Size(17, 14);
			this.RadioButton5.TabIndex = 4;
			//
			//RadioButton4
			//
			this.RadioButton4.Location = new System.Drawing.Point(85, 2);
			this.RadioButton4.Name = "RadioButton4";
			this.RadioButton4.Size = new System.Drawing.Size(17, 14);
			this.RadioButton4.TabIndex = 3;
			//
			//RadioButton3
			//
			this.RadioButton3.Location = new System.Drawing.Point(60, 2);
			this.RadioButton3.Name = "RadioButton3";
			this.RadioButton3.Size = new System.Drawing.Size(17, 14);
			this.RadioButton3.TabIndex = 2;
			//
			//RadioButton2
			//
			this.RadioButton2.Location = new System.Drawing.Point(35, 2);
			this.RadioButton2.Name = "RadioButton2";
			this.RadioButton2.Size = new System.Drawing.Size(17, 14);
			this.RadioButton2.TabIndex = 1;
			//
			//RadioButton1
			//
			this.RadioButton1.Location = new System.Drawing.Point(10, 2);
			this.RadioButton1.Name = "RadioButton1";
			this.RadioButton1.Size = new System.Drawing.Size(17, 14);
			this.RadioButton1.TabIndex = 0;
			//
			//Panel2
			//
			this.Panel2.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.Panel2.Controls.Add(this.Label4);
			this.Panel2.Controls.Add(this.Label5);
			this.Panel2.Controls.Add(this.Label3);
			this.Panel2.Controls.Add(this.Label2);
			this.Panel2.Controls.Add(this.Label1);
			this.Panel2.Location = new System.Drawing.Point(253, 11);
			this.Panel2.Name = "Panel2";
			this.Panel2.Size = new System.Drawing.Size(131, 16);
			this.Panel2.TabIndex = 4;
			//
			//Label4
			//
			this.Label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			this.Label4.ForeColor = System.Drawing.Color.Brown;
			this.Label4.Location = new System.Drawing.Point(106, 0);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(28, 14);
			this.Label4.TabIndex = 4;
			this.Label4.Text = "--";
			//
			//Label5
			//
			this.Label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			this.Label5.ForeColor = System.Drawing.Color.Brown;
			this.Label5.Location = new System.Drawing.Point(82, 0);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(28, 14);
			this.Label5.TabIndex = 3;
			this.Label5.Text = "-";
			//
			//Label3
			//
			this.Label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			this.Label3.ForeColor = System.Drawing.Color.Brown;
			this.Label3.Location = new System.Drawing.Point(58, 0);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(28, 14);
			this.Label3.TabIndex = 2;
			this.Label3.Text = "o";
			//
			//Label2
			//
			this.Label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			this.Label2.ForeColor = System.Drawing.Color.Brown;
			this.Label2.Location = new System.Drawing.Point(34, 0);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(28, 14);
			this.Label2.TabIndex = 1;
			this.Label2.Text = "+";
			//
			//Label1
			//
			this.Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			this.Label1.ForeColor = System.Drawing.Color.Brown;
			this.Label1.Location = new System.Drawing.Point(10, 0);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(28, 14);
			this.Label1.TabIndex = 0;
			this.Label1.Text = "++";
			//
			//Frage
			//
			this.Frage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Frage.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			this.Frage.Location = new System.Drawing.Point(8, 10);
			this.Frage.Name = "Frage";
			this.Frage.Size = new System.Drawing.Size(55, 23);
			this.Frage.TabIndex = 2;
			this.Frage.Text = "Label3";
			this.Frage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			//Titel
			//
			this.Titel.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.Titel.BackColor = System.Drawing.Color.SteelBlue;
			this.Titel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.Titel.ForeColor = System.Drawing.Color.WhiteSmoke;
			this.Titel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.Titel.Location = new System.Drawing.Point(69, 10);
			this.Titel.Name = "Titel";
			this.Titel.Size = new System.Drawing.Size(316, 37);
			this.Titel.TabIndex = 0;
			this.Titel.Text = "Label1";
			this.Titel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.Titel.UseMnemonic = false;
			//
			//FrageGruppe
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.GroupBox1);
			this.Name = "FrageGruppe";
			this.Size = new System.Drawing.Size(392, 88);
			this.GroupBox1.ResumeLayout(false);
			this.Panel1.ResumeLayout(false);
			this.Panel2.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion
	}

}
