/*
 * Lists the currency hedges of one Waehrungsabsicherungen collection through a rendered report
 * whose single RenderWA paragraph is filled from that collection. The New button adds an empty
 * record to the collection. The control does not update the report itself but re-renders when the
 * collection raises WAAdded or WADeleted. SetWaehrungsabsicherungen moves these subscriptions from
 * the old collection to the new one, and Dispose removes them, so a replaced or disposed control
 * stops receiving render calls.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Render;
using Evdavik.Basics;
using Evdavik.Services;

using Evdavik.Documents;
using Render = Evdavik.Render;

namespace norlebex.KreditSpiegel
{
	public class FormWaehrungsabsicherungen : BaseControl, IRendering, ICultureChanged
	{
		#region inner

		private IContainer components;
		protected IDocument m_doc;
		protected Evdavik.Render.RenderedForm m_form;
		protected Waehrungsabsicherungen m_ki;
		protected Evdavik.Render.Paragraph m_rc;
		private FlatButton ButtonNew;
		private MenuItem MenuEndzahlungFix;
		private MenuItem MenuTilgungFix;

		#endregion

		#region Constructors
		public FormWaehrungsabsicherungen(Waehrungsabsicherungen ki, IDocument doc)
		{
			// This call is required by the Windows Form Designer. 
			this.InitializeComponent();
			ResourceCulture.Handle(this);

			this.SetWaehrungsabsicherungen(ki,doc);
			m_rc = new Evdavik.Render.Paragraph(CreateRI(), this);
			m_form = new Evdavik.Render.RenderedForm(new Evdavik.Render.Report(m_rc));
			m_form.Location = new System.Drawing.Point(16, 40);
			// Fills the control except for a 16-pixel margin on each side and room for the button
			// row above; the anchors keep these gaps as the control resizes.
			m_form.Size = new System.Drawing.Size(this.Width - 32, this.Height - 50);
			m_form.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			m_form.render();
			Controls.Add(m_form);
			ButtonNew.Click += new EventHandler(ButtonNew_Click);

		}

		private void ButtonNew_Click(object sender, EventArgs e)
		{
			// The report is not refreshed here; it is redrawn by OnKreditAdded when the collection
			// raises WAAdded.
			m_ki.AddWA(new Waehrungsabsicherung());
		}
		#endregion


		#region static

		public static RenderInfo[] CreateRI()
		{
			return new RenderInfo[] { new RenderWA() };
		}


		#endregion
		#region protected
		protected override void Dispose(bool disposing)
		{
			if (disposing && m_ki != null)
			{
				// Removing with a new delegate instance works because delegates for the same
				// method and target compare equal.
				m_ki.WAAdded -= new Waehrungsabsicherungen.WAAddedEventHandler(OnKreditAdded);
				m_ki.WADeleted -= new Waehrungsabsicherungen.WADeletedEventHandler(OnKreditDeleted);
			}
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.MenuTilgungFix = new System.Windows.Forms.MenuItem();
			this.MenuEndzahlungFix = new System.Windows.Forms.MenuItem();
			this.ButtonNew = new FlatButton();
			this.SuspendLayout();
			// 
			// MenuTilgungFix
			// 
			this.MenuTilgungFix.Index = -1;
			this.MenuTilgungFix.Text = "Tilgungskredit";
			// 
			// MenuEndzahlungFix
			// 
			this.MenuEndzahlungFix.Index = -1;
			this.MenuEndzahlungFix.Text = "Endzahlung";
			// 
			// ButtonNew
			// 
			this.ButtonNew.BackColor = System.Drawing.Color.White;
			this.ButtonNew.data = null;
			this.ButtonNew.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.ButtonNew.ForeColor = System.Drawing.Color.Black;
			this.ButtonNew.Location = new System.Drawing.Point(16, 6);
			this.ButtonNew.Name = "ButtonNew";
			this.ButtonNew.Size = new System.Drawing.Size(128, 23);
			this.ButtonNew.TabIndex = 2;
			this.ButtonNew.Text = "Neuer Absicherung";
			// 
			// FormWaehrungsabsicherungen
			// 
			this.AutoScroll = true;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.ButtonNew});
			this.Name = "FormWaehrungsabsicherungen";
			this.Size = new System.Drawing.Size(502, 168);
			this.ResumeLayout(false);

		}

		public void OnCultureChanged()
		{
			ILocalizeString lt = Central.Instance.Translator();
			ButtonNew.Text = lt["VC.NeueAbsicherung"];
			MenuTilgungFix.Text = lt["VC.Tilgungskredit"];
			MenuEndzahlungFix.Text = lt["VC.Endzahlung"];
		}
		#endregion

		#region protected
		protected void OnKreditAdded(Waehrungsabsicherung k)
		{
			m_form.render();
		}

		protected void OnKreditDeleted(Waehrungsabsicherung k)
		{
			m_form.render();
		}
		#endregion
		#region IRendering Members

		public void Render()
		{
			m_form.render();
		}

		public void SetData(Evdavik.Render.Paragraph r)
		{
			FormWaehrungsabsicherungen.SetDataRI(r, m_ki);
		}
		#region WAs
		public void SetWaehrungsabsicherungen(Waehrungsabsicherungen ki, IDocument doc)
		{
			// Unsubscribing from the previous collection first keeps one control from rendering on
			// the events of two collections; a null ki leaves the control unsubscribed.
			if (m_ki != null) {
				m_ki.WAAdded -= new Waehrungsabsicherungen.WAAddedEventHandler(OnKreditAdded);
				m_ki.WADeleted -= new Waehrungsabsicherungen.WADeletedEventHandler(OnKreditDeleted);
			}
			m_ki = ki;
			m_doc = doc;
			if (m_ki != null) {
				m_ki.WAAdded += new Waehrungsabsicherungen.WAAddedEventHandler(OnKreditAdded);
				m_ki.WADeleted += new Waehrungsabsicherungen.WADeletedEventHandler(OnKreditDeleted);
			}
		}
		#endregion
		#endregion

		#region static
		public static void SetDataRI(Render.Paragraph r, Waehrungsabsicherungen ki)
		{
			// Relies on CreateRI placing the RenderWA at index 0.
			RenderWA rw = (RenderWA)r[0];
			rw.SetData(ki);
		}
		#endregion

		#region IRendering properties
		public Evdavik.Render.RenderInfo[] Selection
		{
			get { return m_form.Selection; }
		}
		#endregion
	}
}
