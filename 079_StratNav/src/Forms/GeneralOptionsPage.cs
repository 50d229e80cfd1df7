/*
 * Shows a settings page with five check boxes bound to the shared GeneralOptions.CurrentInstance
 * object. When built with an IFormOptions host, it fills the boxes from that object when the page
 * loads. It writes them back when the host raises ApplyClicked, and relabels them through the
 * central translator on culture changes. Load must run before Apply, so the boxes show the current
 * values before they are copied back.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Evdavik.Aggr;

using Evdavik.Controls;

using Evdavik.Documents;
using Evdavik.BasicApp;

namespace StratNav.Forms
{
	/// <summary>
	///    Summary description for GeneralOptionsPage.
	/// </summary>
	public class GeneralOptionsPage : UserControl, Evdavik.ICultureChanged
	{
		/// <summary>
		/// Set to CurrentInstance during Load; OnApply does not use this field and reads
		/// CurrentInstance again.
		/// </summary>
		private GeneralOptions generaloptions;
		private Setupoptions setupoptions;
		private IFormOptions m_form;
		private System.ComponentModel.IContainer components;
		internal CheckBox ComputeRelevanz;
		internal CheckBox ConfirmDelete;
		internal CheckBox NavigationRight;
		internal CheckBox noemptylines;
		internal CheckBox Relevanzeditable;
		internal TableLayoutPanel TableLayoutPanel1;

		/// <summary>
		/// Only builds the controls: without a host form, Load is not hooked, Apply is never wired
		/// and culture handling is not registered, so the boxes keep their designer defaults.
		/// </summary>
		public GeneralOptionsPage () : base ()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent ();
		}

		public GeneralOptionsPage (IFormOptions form) : base ()
		{
			// The handler runs only when the page is first shown, after InitializeComponent below
			// has created the check boxes it fills.
			Load += GeneralOptionsPage_Load;
						//
			// Required for Windows Form Designer support
			//
			InitializeComponent ();

			// The host's Apply button is the only trigger that copies the check box states back
			// into the options.
			form.ApplyClicked += OnApply;
			Evdavik.Basics.ResourceCulture.Handle (this);
		}

		/// <summary>
		/// Writes the same five values to CurrentInstance that Load read, so an unchanged page
		/// writes back exactly what it loaded; the body does the same whatever bOK is.
		/// </summary>
		public void OnApply (bool bOK)
		{
			GeneralOptions opts = GeneralOptions.CurrentInstance;
			opts.confirmdelete = ConfirmDelete.Checked;
			opts.noemptylines = noemptylines.Checked;
			opts.navigationright = NavigationRight.Checked;
			opts.relevanzeditable = Relevanzeditable.Checked;
			opts.ComputeRelevanz = ComputeRelevanz.Checked;
		}

		public void OnCultureChanged ()
		{
			// The translator is fetched on each call, so the labels follow the culture that is
			// current when the change is reported; each key replaces the German designer text of
			// one box, and the last replaces the page's own Text.
			Evdavik.ILocalizeString localizer = Evdavik.Services._CentralServices.Translator (Evdavik.Central.Instance);
			ConfirmDelete.Text = localizer ["General.ConfirmDelete"];
			noemptylines.Text = localizer ["General.NoEmptyLines"];
			NavigationRight.Text = localizer ["General.NavigationRight"];
			Relevanzeditable.Text = localizer ["General.RelevanzEditable"];
			ComputeRelevanz.Text = localizer ["General.ComputeRelevanz"];
			this.Text = localizer ["General.Page"];
		}

		#region Eventhandling

		private void GeneralOptionsPage_Load (object sender, EventArgs e)
		{
			// In the designer, DesignMode is true, so the runtime options object is not touched
			// and the boxes keep their designer state.
			if (!DesignMode) {
				GeneralOptions opts = GeneralOptions.CurrentInstance;
				generaloptions = opts;
				setupoptions = new Setupoptions ();

				// Same five field pairs as OnApply, in the same pairing, so loading and applying
				// match box for box.
				ConfirmDelete.Checked = opts.confirmdelete;
				noemptylines.Checked = opts.noemptylines;
				NavigationRight.Checked = opts.navigationright;
				Relevanzeditable.Checked = opts.relevanzeditable;
				ComputeRelevanz.Checked = opts.ComputeRelevanz;
			}
		}
		#endregion

		#region Designer Methods
		protected override void Dispose (bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose ();
			}
			base.Dispose (disposing);
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent ()
		{
			this.ComputeRelevanz = new CheckBox ();
			this.Relevanzeditable = new CheckBox ();
			this.NavigationRight = new CheckBox ();
			this.noemptylines = new CheckBox ();
			this.ConfirmDelete = new CheckBox ();
			this.TableLayoutPanel1 = new TableLayoutPanel ();
			this.TableLayoutPanel1.SuspendLayout ();
			this.SuspendLayout ();
			//
			// ComputeRelevanz
			//
			this.ComputeRelevanz.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.ComputeRelevanz.AutoSize = true;
			this.ComputeRelevanz.Location = new Point (3, 95);
			this.ComputeRelevanz.Name = "ComputeRelevanz";
			this.ComputeRelevanz.Size = new Size (254, 17);
			this.ComputeRelevanz.TabIndex = 18;
			this.ComputeRelevanz.Text = "Relevanzen der Risiken vorschlagen und prüfen";
			//
			// Relevanzeditable
			//
			this.Relevanzeditable.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.Relevanzeditable.AutoSize = true;
			this.Relevanzeditable.Location = new Point (3, 72);
			this.Relevanzeditable.Name = "Relevanzeditable";
			this.Relevanzeditable.Size = new Size (141, 17);
			this.Relevanzeditable.TabIndex = 12;
			this.Relevanzeditable.Text = "Relevanzskala änderbar";
			//
			// NavigationRight
			//
			this.NavigationRight.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.NavigationRight.AutoSize = true;
			this.NavigationRight.Location = new Point (3, 49);
			this.NavigationRight.Name = "NavigationRight";
			this.NavigationRight.Size = new Size (349, 17);
			this.NavigationRight.TabIndex = 11;
			this.NavigationRight.Text = "Dokumentenstruktur nach nächstem Programmstart auf rechter Seite";
			//
			// noemptylines
			//
			this.noemptylines.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.noemptylines.AutoSize = true;
			this.noemptylines.Location = new Point (3, 26);
			this.noemptylines.Name = "noemptylines";
			this.noemptylines.Size = new Size (243, 17);
			this.noemptylines.TabIndex = 10;
			this.noemptylines.Text = "leere Tabellenzeilen bei Reports unterdrücken";
			//
			// ConfirmDelete
			//
			this.ConfirmDelete.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.ConfirmDelete.AutoSize = true;
			this.ConfirmDelete.Location = new Point (3, 3);
			this.ConfirmDelete.Name = "ConfirmDelete";
			this.ConfirmDelete.Size = new Size (193, 17);
			this.ConfirmDelete.TabIndex = 9;
			this.ConfirmDelete.Text = "Löschen von Elementen bestätigen";
			//
			// TableLayoutPanel1
			//
			this.TableLayoutPanel1.AutoSize = true;
			this.TableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			// One column and six row styles; the position on screen comes from the row index
			// passed to Controls.Add, not from the order of the calls, so ComputeRelevanz, added
			// third, appears last in row 4 below Relevanzeditable in row 3, and row 5 stays empty.
			this.TableLayoutPanel1.ColumnCount = 1;
			this.TableLayoutPanel1.ColumnStyles.Add (new ColumnStyle ());
			this.TableLayoutPanel1.Controls.Add (this.ConfirmDelete, 0, 0);
			this.TableLayoutPanel1.Controls.Add (this.noemptylines, 0, 1);
			this.TableLayoutPanel1.Controls.Add (this.ComputeRelevanz, 0, 4);
			this.TableLayoutPanel1.Controls.Add (this.NavigationRight, 0, 2);
			this.TableLayoutPanel1.Controls.Add (this.Relevanzeditable, 0, 3);
			this.TableLayoutPanel1.Location = new Point (8, 3);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 6;
			this.TableLayoutPanel1.RowStyles.Add (new RowStyle ());
			this.TableLayoutPanel1.RowStyles.Add (new RowStyle ());
			this.TableLayoutPanel1.RowStyles.Add (new RowStyle ());
			this.TableLayoutPanel1.RowStyles.Add (new RowStyle ());
			this.TableLayoutPanel1.RowStyles.Add (new RowStyle ());
			this.TableLayoutPanel1.RowStyles.Add (new RowStyle ());
			this.TableLayoutPanel1.Size = new Size (355, 115);
			this.TableLayoutPanel1.TabIndex = 20;
			//
			// GeneralOptionsPage
			//
			this.AutoSize = true;
			this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.Controls.Add (this.TableLayoutPanel1);
			this.Name = "GeneralOptionsPage";
			this.Size = new Size (366, 121);
			this.TableLayoutPanel1.ResumeLayout (false);
			this.TableLayoutPanel1.PerformLayout ();
			this.ResumeLayout (false);
			this.PerformLayout ();
		}
		#endregion
	}
}
