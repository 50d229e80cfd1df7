/*
 * Edits one Waehrungsabsicherung in a row of input controls and shows a rendered report of the
 * document's plan financial statements beneath it. The wa setter copies a record into the
 * controls, and the wa getter copies the control values back into that same instance. The
 * Bezeichnung and delete handlers act on the record directly, so wa must be assigned before the
 * user can type or click. The TypBox selection decides whether the price or the effective date is
 * shown. The two currency boxes share a handler that warns when both select the same factor, and
 * CreateRI and SetDataRI depend on each other's element order.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using teldarel.common;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Render;
using Evdavik.Basics;
using Evdavik.Services;
using norlebex.uprofil;
// using norlebex.uprofil.data;
using norlebex.Risikofaktor;
using teldarel.data;
using Evdavik.Documents;
using Render = Evdavik.Render;
using norlebex.Divers;

namespace norlebex.KreditSpiegel
{
	public class FormWaehrungsabsicherung : BaseControl, IRendering, ICultureChanged
	{
		#region inner

		#region variable

		private DateTimePicker AnfangBox;
		private TextBox Bezeichnung;
		private Button ButtonDelete;
		private DateTimePicker EffektivBox;
		private DateTimePicker EndeBox;
		private ErrorProvider ErrorProvider1;
		private DoubleBox KursBox;
		private Label Label1;
		private Label Label2;
		private Label Label3;
		private Label Label4;
		private Label Label5;
		private Label LabelEffektiv;
		private Label Label7;
		private Label Label8;
		private Label LabelPreis;
		private DoubleBox Nominal;
		private DoubleBox PreisBox;
		private ToolTip ToolTip1;
		private ComboBox TypBox;
		private WaehrungBox Waehrung;
		private IContainer components;
		protected IDocument m_doc;
		protected Evdavik.Render.RenderedForm m_form;
		protected Evdavik.Render.Paragraph m_rc;
		private Label Label6;
		private WaehrungBox AufBox;
		private Label label9;
		private Label labelMessage;

		/// <summary>
		/// Record being edited. It is set by the wa setter and also written by
		/// Bezeichnung_TextChanged, so it is null until wa is assigned.
		/// </summary>
		protected Waehrungsabsicherung m_wa;
		#endregion
		#endregion
		#region Constructors
		public FormWaehrungsabsicherung(IDocument doc)
		{
			// This call is required by the Windows Form Designer. 
			this.InitializeComponent();
			ResourceCulture.Handle(this);

			m_doc = doc;
			m_rc = new Evdavik.Render.Paragraph(CreateRI(), this);
			AufBox.Groups = new string[] { "currency", "commodity" };

			// render form
			m_form = new Evdavik.Render.RenderedForm(new Evdavik.Render.Report(m_rc));
			// The report sits at y=45, below the 56-pixel-high input row; its tab does not scroll,
			// and SelfSize then expands the form to its rendered content.
			m_form.Location = new System.Drawing.Point(16, 45);
			m_form.tab.AutoScroll = false;
			m_form.render();

			// und in sich selbst ausdehnen
			m_form.SelfSize();

			Controls.Add(m_form);

			// The list order differs from the stored codes: row index 1 "Future-Long" stores 5,
			// and index 2 "Call-Long" stores 1. TypBox_SelectedIndexChanged uses the index while
			// the wa property stores the Value, so reordering rows changes which types show a
			// price.
			DataTable t = new DataTable();
			t.Columns.Add(new DataColumn("Name", typeof(string)));
			t.Columns.Add(new DataColumn("Value", typeof(int)));
			t.Rows.Add(new object[] { "Future-Short", 0 });
			t.Rows.Add(new object[] { "Future-Long", 5 });
			t.Rows.Add(new object[] { "Call-Long", 1 });
			t.Rows.Add(new object[] { "Call-Short", 2 });
			t.Rows.Add(new object[] { "Put-Long", 3 });
			t.Rows.Add(new object[] { "Put-Short", 4 });

			TypBox.DisplayMember = "Name";
			TypBox.ValueMember = "Value";
			TypBox.DataSource = t;


			Bezeichnung.TextChanged += new EventHandler(Bezeichnung_TextChanged);
			ButtonDelete.Click += new EventHandler(ButtonDelete_Click);
			TypBox.SelectedIndexChanged += new EventHandler(TypBox_SelectedIndexChanged);
			Waehrung.SelectedIndexChanged += new EventHandler(Waehrung_SelectedIndexChanged);
			// Both currency boxes share one handler, and the direct call after wiring sets the
			// message once for the initial selections.
			AufBox.SelectedIndexChanged += new EventHandler(Waehrung_SelectedIndexChanged);
			Waehrung_SelectedIndexChanged(null, null);
			Nominal.NumberFormat = teldarel.common.currency.N2;
		}

		private void Waehrung_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The null check keeps two empty selections from counting as equal, so the message
			// appears only when both boxes hold the same non-null factor.
			if (Waehrung.SelectedRF != null && Waehrung.SelectedRF == AufBox.SelectedRF)
			{
				labelMessage.Text = "Sicherung in gleicher Währung";
			}
			else labelMessage.Text = string.Empty;
		}

		#endregion
		#region Events
		#region Changes nach Main
		private void Bezeichnung_TextChanged(object sender, EventArgs e)
		{
			// Writes straight into the record, so this runs, and needs m_wa, even while the wa
			// setter fills the text box.
			m_wa.bezeichnung = Bezeichnung.Text;
		}

		private void ButtonDelete_Click(object sender, EventArgs e)
		{
			m_wa.RequestDelete();
		}
		#endregion
		#endregion
		#region public
		#region static

		/// <summary>
		/// Builds a single-element array; SetDataRI casts element 0 to RenderIstJahresabschluss, so
		/// the type and order here must match it.
		/// </summary>
		public static RenderInfo[] CreateRI()
		{
			RenderIstJahresabschluss rjSelf = new RenderIstJahresabschluss(RFReport.lines);
			rjSelf.title = Central.Instance.Translator()["VC.Unternehmensplanung"]; //"Unternehmensplanung";

			return new RenderInfo[] { rjSelf };
		}


		#endregion
		#region protected
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion
		#region private
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormWaehrungsabsicherung));
			this.Bezeichnung = new System.Windows.Forms.TextBox();
			this.Nominal = new Evdavik.BaseCtrl.DoubleBox();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.Label1 = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.Label4 = new System.Windows.Forms.Label();
			this.AnfangBox = new System.Windows.Forms.DateTimePicker();
			this.ButtonDelete = new System.Windows.Forms.Button();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.EndeBox = new System.Windows.Forms.DateTimePicker();
			this.LabelEffektiv = new System.Windows.Forms.Label();
			this.Label5 = new System.Windows.Forms.Label();
			this.LabelPreis = new System.Windows.Forms.Label();
			this.PreisBox = new Evdavik.BaseCtrl.DoubleBox();
			this.Label7 = new System.Windows.Forms.Label();
			this.TypBox = new System.Windows.Forms.ComboBox();
			this.Waehrung = new norlebex.Divers.WaehrungBox();
			this.Label8 = new System.Windows.Forms.Label();
			this.KursBox = new Evdavik.BaseCtrl.DoubleBox();
			this.EffektivBox = new System.Windows.Forms.DateTimePicker();
			this.Label6 = new System.Windows.Forms.Label();
			this.AufBox = new norlebex.Divers.WaehrungBox();
			this.label9 = new System.Windows.Forms.Label();
			this.labelMessage = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
			this.SuspendLayout();
			// 
			// Bezeichnung
			// 
			this.Bezeichnung.Location = new System.Drawing.Point(72, 24);
			this.Bezeichnung.Name = "Bezeichnung";
			this.Bezeichnung.Size = new System.Drawing.Size(100, 20);
			this.Bezeichnung.TabIndex = 1;
			// 
			// Nominal
			// 
			this.Nominal.EmptyStringValue = Double.NaN;
			this.Nominal.ErrorProvider = this.ErrorProvider1;
			this.Nominal.Location = new System.Drawing.Point(339, 24);
			this.Nominal.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Nominal.MaxExclusive = false;
			this.Nominal.MaxValue = 1.7976931348623157E+308;
			this.Nominal.MinExclusive = false;
			this.Nominal.MinValue = Double.MinValue;
			this.Nominal.Name = "Nominal";
			this.Nominal.Size = new System.Drawing.Size(78, 20);
			this.Nominal.TabIndex = 2;
			this.Nominal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// ErrorProvider1
			// 
			this.ErrorProvider1.ContainerControl = this;
			// 
			// Label1
			// 
			this.Label1.BackColor = System.Drawing.Color.Transparent;
			this.Label1.Location = new System.Drawing.Point(72, 8);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(98, 16);
			this.Label1.TabIndex = 3;
			this.Label1.Text = "Bezeichnung";
			// 
			// Label2
			// 
			this.Label2.BackColor = System.Drawing.Color.Transparent;
			this.Label2.Location = new System.Drawing.Point(339, 8);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(78, 16);
			this.Label2.TabIndex = 4;
			this.Label2.Text = "Nominalbetrag";
			// 
			// Label3
			// 
			this.Label3.BackColor = System.Drawing.Color.Transparent;
			this.Label3.Location = new System.Drawing.Point(419, 8);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(52, 16);
			this.Label3.TabIndex = 5;
			this.Label3.Text = "Währung";
			// 
			// Label4
			// 
			this.Label4.BackColor = System.Drawing.Color.Transparent;
			this.Label4.Location = new System.Drawing.Point(572, 8);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(76, 16);
			this.Label4.TabIndex = 7;
			this.Label4.Text = "Kaufdatum";
			// 
			// AnfangBox
			// 
			this.AnfangBox.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.AnfangBox.Location = new System.Drawing.Point(572, 24);
			this.AnfangBox.Name = "AnfangBox";
			this.AnfangBox.Size = new System.Drawing.Size(80, 20);
			this.AnfangBox.TabIndex = 4;
			// 
			// ButtonDelete
			// 
			this.ButtonDelete.Image = global::norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
			this.ButtonDelete.Location = new System.Drawing.Point(24, 16);
			this.ButtonDelete.Name = "ButtonDelete";
			this.ButtonDelete.Size = new System.Drawing.Size(28, 26);
			this.ButtonDelete.TabIndex = 29;
			this.ToolTip1.SetToolTip(this.ButtonDelete, "wa löschen");
			// 
			// EndeBox
			// 
			this.EndeBox.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.EndeBox.Location = new System.Drawing.Point(732, 24);
			this.EndeBox.Name = "EndeBox";
			this.EndeBox.Size = new System.Drawing.Size(80, 20);
			this.EndeBox.TabIndex = 31;
			// 
			// LabelEffektiv
			// 
			this.LabelEffektiv.BackColor = System.Drawing.Color.Transparent;
			this.LabelEffektiv.Location = new System.Drawing.Point(652, 8);
			this.LabelEffektiv.Name = "LabelEffektiv";
			this.LabelEffektiv.Size = new System.Drawing.Size(80, 16);
			this.LabelEffektiv.TabIndex = 41;
			this.LabelEffektiv.Text = "Effektivdatum";
			// 
			// Label5
			// 
			this.Label5.BackColor = System.Drawing.Color.Transparent;
			this.Label5.Location = new System.Drawing.Point(732, 8);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(76, 16);
			this.Label5.TabIndex = 32;
			this.Label5.Text = "Enddatum";
			// 
			// LabelPreis
			// 
			this.LabelPreis.BackColor = System.Drawing.Color.Transparent;
			this.LabelPreis.Location = new System.Drawing.Point(815, 8);
			this.LabelPreis.Name = "LabelPreis";
			this.LabelPreis.Size = new System.Drawing.Size(78, 16);
			this.LabelPreis.TabIndex = 34;
			this.LabelPreis.Text = "Preis in €";
			// 
			// PreisBox
			// 
			this.PreisBox.EmptyStringValue = Double.NaN;
			this.PreisBox.ErrorProvider = this.ErrorProvider1;
			this.PreisBox.Location = new System.Drawing.Point(815, 24);
			this.PreisBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.PreisBox.MaxExclusive = false;
			this.PreisBox.MaxValue = 1.7976931348623157E+308;
			this.PreisBox.MinExclusive = false;
			this.PreisBox.MinValue = Double.MinValue;
			this.PreisBox.Name = "PreisBox";
			this.PreisBox.Size = new System.Drawing.Size(78, 20);
			this.PreisBox.TabIndex = 33;
			this.PreisBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Label7
			// 
			this.Label7.BackColor = System.Drawing.Color.Transparent;
			this.Label7.Location = new System.Drawing.Point(173, 8);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(78, 16);
			this.Label7.TabIndex = 35;
			this.Label7.Text = "Typ";
			// 
			// TypBox
			// 
			this.TypBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.TypBox.Items.AddRange(new object[] {
            "Future",
            "Future-Long",
            "Call-Long",
            "Call-Short",
            "Put-Long",
            "Put-Short"});
			this.TypBox.Location = new System.Drawing.Point(173, 24);
			this.TypBox.Name = "TypBox";
			this.TypBox.Size = new System.Drawing.Size(80, 21);
			this.TypBox.TabIndex = 36;
			// 
			// Waehrung
			// 
			this.Waehrung.DisplayMember = "label";
			this.Waehrung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.Waehrung.Location = new System.Drawing.Point(419, 24);
			this.Waehrung.Name = "Waehrung";
			this.Waehrung.SelectedRF = null;
			this.Waehrung.Size = new System.Drawing.Size(70, 21);
			this.Waehrung.TabIndex = 37;
			this.Waehrung.ValueMember = "ID";
			// 
			// Label8
			// 
			this.Label8.BackColor = System.Drawing.Color.Transparent;
			this.Label8.Location = new System.Drawing.Point(492, 8);
			this.Label8.Name = "Label8";
			this.Label8.Size = new System.Drawing.Size(78, 16);
			this.Label8.TabIndex = 39;
			this.Label8.Text = "Kurs";
			// 
			// KursBox
			// 
			this.KursBox.EmptyStringValue = Double.NaN;
			this.KursBox.ErrorProvider = this.ErrorProvider1;
			this.KursBox.Location = new System.Drawing.Point(492, 24);
			this.KursBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.KursBox.MaxExclusive = false;
			this.KursBox.MaxValue = 1.7976931348623157E+308;
			this.KursBox.MinExclusive = false;
			this.KursBox.MinValue = Double.MinValue;
			this.KursBox.Name = "KursBox";
			this.KursBox.Size = new System.Drawing.Size(78, 20);
			this.KursBox.TabIndex = 38;
			this.KursBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// EffektivBox
			// 
			this.EffektivBox.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.EffektivBox.Location = new System.Drawing.Point(652, 24);
			this.EffektivBox.Name = "EffektivBox";
			this.EffektivBox.Size = new System.Drawing.Size(80, 20);
			this.EffektivBox.TabIndex = 42;
			// 
			// Label6
			// 
			this.Label6.BackColor = System.Drawing.Color.Transparent;
			this.Label6.Location = new System.Drawing.Point(489, 8);
			this.Label6.Name = "Label6";
			this.Label6.Size = new System.Drawing.Size(80, 16);
			this.Label6.TabIndex = 41;
			this.Label6.Text = "Effektivdatum";
			// 
			// AufBox
			// 
			this.AufBox.DisplayMember = "label";
			this.AufBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.AufBox.Groups = null;
			this.AufBox.Location = new System.Drawing.Point(257, 24);
			this.AufBox.Name = "AufBox";
			this.AufBox.SelectedRF = null;
			this.AufBox.Size = new System.Drawing.Size(80, 21);
			this.AufBox.TabIndex = 44;
			this.AufBox.ValueMember = "ID";
			// 
			// label9
			// 
			this.label9.BackColor = System.Drawing.Color.Transparent;
			this.label9.Location = new System.Drawing.Point(257, 8);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(78, 16);
			this.label9.TabIndex = 43;
			this.label9.Text = "Auf";
			// 
			// labelMessage
			// 
			this.labelMessage.BackColor = System.Drawing.Color.Transparent;
			this.labelMessage.ForeColor = System.Drawing.Color.DarkRed;
			this.labelMessage.Location = new System.Drawing.Point(911, 0);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new System.Drawing.Size(77, 56);
			this.labelMessage.TabIndex = 45;
			// 
			// FormWaehrungsabsicherung
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.labelMessage);
			this.Controls.Add(this.AufBox);
			this.Controls.Add(this.label9);
			this.Controls.Add(this.Label8);
			this.Controls.Add(this.KursBox);
			this.Controls.Add(this.PreisBox);
			this.Controls.Add(this.Nominal);
			this.Controls.Add(this.Bezeichnung);
			this.Controls.Add(this.Waehrung);
			this.Controls.Add(this.TypBox);
			this.Controls.Add(this.Label7);
			this.Controls.Add(this.LabelPreis);
			this.Controls.Add(this.EndeBox);
			this.Controls.Add(this.Label5);
			this.Controls.Add(this.ButtonDelete);
			this.Controls.Add(this.AnfangBox);
			this.Controls.Add(this.LabelEffektiv);
			this.Controls.Add(this.EffektivBox);
			this.Controls.Add(this.Label4);
			this.Controls.Add(this.Label3);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.Label1);
			this.Name = "FormWaehrungsabsicherung";
			this.Size = new System.Drawing.Size(988, 56);
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion
		#endregion
		#region ICultureChanged Members

		public void OnCultureChanged()
		{
			ILocalizeString lt = Central.Instance.Translator();

			Label1.Text = lt["VC.Bezeichnung"];
			Label2.Text = lt["VC.Nominalbetrag"];
			Label3.Text = lt["VC.Waehrung"];
			Label4.Text = lt["VC.Kaufdatum"];
			LabelEffektiv.Text = lt["VC.Effektivdatum"];
			Label5.Text = lt["VC.Enddatum"];
			LabelPreis.Text = lt["VC.PreisInEUR"];
			Label7.Text = lt["VC.Typ"];
			Label8.Text = lt["VC.Kurs"];

		}

		#endregion
		#region IRendering Members

		/// <summary>
		/// Does nothing until the report form exists; otherwise it redraws the form and expands it
		/// to the new content.
		/// </summary>
		public void Render()
		{
			if (m_form != null)
			{
				m_form.render();
				// ab jetzt ausdehnen!!
				// und in sich selbst ausdehnen
				m_form.SelfSize();
			}
		}

		public void SetData(Evdavik.Render.Paragraph r)
		{
			SetDataRI(r, m_doc);
		}

		/// <summary>
		/// Static so a paragraph can be filled from a document without a form instance. It builds a
		/// JJdoc from the document currency, a tree over the plan statements' items, and the size
		/// and industry index of the general section, then hands it to the first paragraph element.
		/// </summary>
		public static void SetDataRI(Evdavik.Render.Paragraph r, IDocument doc)
		{
			Allgemeines ug = doc.Get(UP.Allgemeines);
			Jahresabschluesse ist = doc.PlanJahresabschluesse();

			JJdoc jd = new JJdoc(doc.Currency(), new JTree(ist.ItemArray, null, -1), ug.groesse, ug.branchenindex);
			((RenderIstJahresabschluss)r[0]).SetData(jd);
		}

		#endregion

		public void SetupCurrency(Faktoreninventar fi)
		{
		}

		/// <summary>
		/// Indices 0 and 1 are the futures rows, which show the effective date and hide the price;
		/// every index above 1 shows the price instead. With no selection, SelectedIndex is -1,
		/// which counts as a future.
		/// </summary>
		private void TypBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			PreisBox.Visible = TypBox.SelectedIndex > 1;
			LabelPreis.Visible = TypBox.SelectedIndex > 1;
			EffektivBox.Visible = TypBox.SelectedIndex <= 1;
			LabelEffektiv.Visible = TypBox.SelectedIndex <= 1;

		}

		/// <summary>
		/// Returns a fresh layout on each access: portrait, no page breaks, margins of 5 on each
		/// side, and five lines, each formatted with "{0}".
		/// </summary>
		public static teldarel.data.JAConfig.TableReportInfo RFReport {
			get {
				teldarel.data.JAConfig.TableReportInfo ti = new teldarel.data.JAConfig.TableReportInfo();

				ti.pagebreakafter = false;
				ti.pagebreakbefore = false;
				ti.landscape = false;
				ti.HorzCenter = false;

				ti.outerpadding = new System.Drawing.Printing.Margins(5, 5, 5, 5);
				ti.innerpadding = new System.Drawing.Printing.Margins(5, 5, 5, 5);

				ti.AddLine(new teldarel.data.JAConfig.ReportLine("umsatz", "{0}", true, "")); // "Umsatzerlöse"
				ti.AddLine(new teldarel.data.JAConfig.ReportLine("materialaufwand", "{0}",
					true, "")); // "Materialaufwand"
				ti.AddLine(new teldarel.data.JAConfig.ReportLine("personalaufwand", "{0}",
					true, "")); // "Personalaufwand"
				ti.AddLine(new teldarel.data.JAConfig.ReportLine("ForderungenLuL", "{0}",
					true, "")); // "Forderungen L.u.L."
				ti.AddLine(new teldarel.data.JAConfig.ReportLine("VerbindlichkeitenLuL", "{0}",
					true, "")); // "Verbindlichkeiten L.u.L."

				return ti;
			}
		}

		#region Waehrungsabsicherung
		/// <summary>
		/// Not a snapshot: the getter overwrites the held record with the current control values
		/// and returns that same instance.
		/// </summary>
		public Waehrungsabsicherung wa {
			get {

				m_wa.bezeichnung = Bezeichnung.Text;

				double d;
				Nominal.GetDoubleValue(out d);
				m_wa.nominal = d;
				m_wa.waehrung = Waehrung.SelectedRF;
				m_wa.auf = AufBox.SelectedRF;

				m_wa.ende = EndeBox.Value;
				m_wa.begin = AnfangBox.Value;
				m_wa.Effektiv = EffektivBox.Value;

				PreisBox.GetDoubleValue(out d);
				m_wa.preis = d;
				KursBox.GetDoubleValue(out d);
				m_wa.kurs = d;
				// Unboxes the int code from the Value column, not the list index; for example,
				// "Future-Long" yields 5.
				m_wa.type = (int)TypBox.SelectedValue;
				return m_wa;
			}
			set {

				// m_wa is assigned before any control so that Bezeichnung_TextChanged, raised by
				// the next line, writes into the new record.
				m_wa = value;

				Bezeichnung.Text = m_wa.bezeichnung;
				Nominal.SetDoubleValue(m_wa.nominal);
				Waehrung.SelectedRF = m_wa.waehrung;
				AufBox.SelectedRF = m_wa.auf;

				EndeBox.Value = m_wa.ende;
				EffektivBox.Value = m_wa.Effektiv;
				AnfangBox.Value = m_wa.begin;
				PreisBox.SetDoubleValue(m_wa.preis);
				KursBox.SetDoubleValue(m_wa.kurs);
				TypBox.SelectedValue = m_wa.type;
				// Called directly because assigning SelectedValue raises SelectedIndexChanged only
				// when the index changes, which would otherwise leave the price and date
				// visibility stale.
				TypBox_SelectedIndexChanged(null,null);
			}
		}

		#endregion
	}
}
