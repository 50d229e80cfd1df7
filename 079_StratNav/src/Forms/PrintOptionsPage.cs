/*
 * Lets the user edit print header and footer texts, each split into left, center and right slots,
 * and choose whether risks print one per page or collated. The IFormOptions constructor hooks
 * OnApply to the host form's ApplyClicked event and builds a radio group mapping the two risk
 * buttons to false and true. Assigning po copies a PrintOptions into the six text boxes and the
 * radio group, and OnApply later writes the edited values back into that same object. po must
 * therefore be set before the form raises ApplyClicked, since OnApply dereferences the stored
 * options. OnCultureChanged refreshes all captions from the translator.
 */
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Framework;
using Evdavik.Services;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;

namespace StratNav.Forms
{
	public class PrintOptionsPage : UserControl, ICultureChanged
	{
		[ExternalSwitch("Fußzeile unten Links", Category = "Printing"
			, ExplicitFullName = "teldarel.kmu.PrintOptionsPage.LowerLeftFooter")]
		public static string LowerLeftFooter { get; set; }

		[ExternalSwitch("Nutzernamen hinzufügen", Category = "Printing"
			, ExplicitFullName = "teldarel.kmu.PrintOptionsPage.AddUserName")]
		public static bool AddUserName { get; set; }

		/// <summary>
		/// Defaults to true, while the other two switches keep their type defaults (null and
		/// false).
		/// </summary>
		[ExternalSwitch("Risiken zusammenfassen zulassen", Category = "Printing"
			, ExplicitFullName = "teldarel.kmu.PrintOptionsPage.AllowCollateRisk")]
		public static bool AllowCollateRisk { get; set; } = true;

		private PrintOptions printoptions { get; set; }
		/// <summary>
		/// Maps SinglePages to false and CollatePages to true, so its check value is the
		/// collaterisk flag itself.
		/// </summary>
		private RadioCollection<bool> collate;

		private IContainer components;
		internal GroupBox BoxRisiken;
		internal Label Center1;
		internal Label Center2;
		internal RadioButton CollatePages;
		public Label Company;
		internal Label Filename;
		internal GroupBox FooterBox;
		public TextBox FooterCenter;
		public TextBox FooterLeft;
		public TextBox FooterRight;
		internal GroupBox GroupBox1;
		internal GroupBox GroupBox2;
		internal GroupBox HeaderBox;
		public TextBox HeaderCenter;
		public TextBox HeaderLeft;
		public TextBox HeaderRight;
		internal Label Label1;
		internal Label Label10;
		internal Label Label11;
		internal Label Label12;
		internal Label Label13;
		internal Label Label14;
		internal Label Label15;
		internal Label Label16;
		internal Label Label17;
		internal Label Label2;
		public Label Label3;
		internal Label Label4;
		internal Label Label5;
		internal Label Label6;
		internal Label Label7;
		internal Label Label8;
		internal Label Label9;
		internal Label Left1;
		internal Label Left2;
		internal Label LongDate;
		internal Label LongWeekday;
		internal Label Modified;
		internal Label Pagecount;
		internal Label pagenumber;
		internal Label Right1;
		internal Label Right2;
		internal Label ShortDate;
		internal Label ShortWeekday;
		internal RadioButton SinglePages;
		internal TableLayoutPanel TableLayoutPanel1;
		internal TableLayoutPanel TableLayoutPanel2;
		internal TableLayoutPanel TableLayoutPanel3;
		internal TableLayoutPanel TableLayoutPanel4;
		internal TableLayoutPanel TableLayoutPanel5;
		internal TableLayoutPanel TableLayoutPanel6;
		internal TableLayoutPanel TableLayoutPanel7;
		internal TableLayoutPanel TableLayoutPanel8;
		public TextBox TextBox1;
		public TextBox TextBox2;
		public TextBox TextBox3;
		public TextBox TextBox4;
		public TextBox TextBox5;
		public TextBox TextBox6;
		internal Label Time;
		internal Label Wildcards;

		public PrintOptionsPage() => InitializeComponent();

		/// <summary>
		/// Only this constructor creates collate and subscribes to Apply, so the po setter and
		/// OnApply depend on a page built this way.
		/// </summary>
		public PrintOptionsPage(IFormOptions form)
		{
			InitializeComponent();
			form.ApplyClicked += OnApply;
			ResourceCulture.Handle(this);    //Immer, nachdem bereits mal der Content/Controls initialisiert wurde.
			collate = new RadioCollection<bool>();
			collate.add(SinglePages, false);
			collate.add(CollatePages, true);

			Filename.Click += new EventHandler(Filename_Click);
			LongDate.Click += new EventHandler(LongDate_Click);
			LongWeekday.Click += new EventHandler(LongWeekday_Click);
			Pagecount.Click += new EventHandler(Pagecount_Click);
			pagenumber.Click += new EventHandler(pagenumber_Click);
			ShortDate.Click += new EventHandler(ShortDate_Click);
			ShortWeekday.Click += new EventHandler(ShortWeekday_Click);
			Time.Click += new EventHandler(Time_Click);
		}

		public PrintOptions po
		{
			get => printoptions;
			set
			{
				printoptions = value ?? throw new ArgumentNullException("printoptions");
				printoptions = printoptions;

				// Checks the radio button whose mapped value equals the flag, e.g. true checks
				// CollatePages.
				collate.check = printoptions.collaterisk;

				// Slots are indexed 0 = left, 1 = center, 2 = right in both the header and footer
				// arrays, and OnApply uses the same indices.
				HeaderLeft.Text = printoptions.header[0];
				HeaderCenter.Text = printoptions.header[1];
				HeaderRight.Text = printoptions.header[2];
				FooterLeft.Text = printoptions.footer[0];
				FooterCenter.Text = printoptions.footer[1];
				FooterRight.Text = printoptions.footer[2];
			}
		}

		private void Filename_Click(object sender, EventArgs e) { }

		private void LongDate_Click(object sender, EventArgs e) { }

		private void LongWeekday_Click(object sender, EventArgs e) { }

		/// <summary>
		/// Writes back into the PrintOptions instance last assigned through po, so the caller sees
		/// the edits in the object it passed in; bOK is not consulted.
		/// </summary>
		public void OnApply(bool bOK)
		{
			printoptions.header[0] = HeaderLeft.Text;
			printoptions.header[1] = HeaderCenter.Text;
			printoptions.header[2] = HeaderRight.Text;
			printoptions.footer[0] = FooterLeft.Text;
			printoptions.footer[1] = FooterCenter.Text;
			printoptions.footer[2] = FooterRight.Text;
			printoptions.collaterisk = collate.check;
		}

		public void OnCultureChanged()
		{
			ILocalizeString xlat = _CentralServices.Translator(Central.Instance);
			Text = xlat["Print.Caption"];
			Left1.Text = xlat["Print.Left"];
			Left2.Text = xlat["Print.Left"];
			Center1.Text = xlat["Print.Center"];
			Center2.Text = xlat["Print.Center"];
			Right1.Text = xlat["Print.Right"];
			Right2.Text = xlat["Print.Right"];
			HeaderBox.Text = xlat["Print.Header"];
			FooterBox.Text = xlat["Print.Footer"];
			Wildcards.Text = xlat["Print.Wildcard"];
			// The placeholder code in front stays untranslated and only the description is
			// localized, e.g. "&p " plus the translated page-number text. These labels have
			// UseMnemonic turned off, so the ampersand shows literally instead of marking an
			// access key.
			pagenumber.Text = "&p " + xlat["Print.Pagenumber"];
			Pagecount.Text = "&n " + xlat["Print.Pagecount"];
			Filename.Text = "&f " + xlat["Print.Filename"];
			ShortDate.Text = "&d " + xlat["Print.ShortDate"];
			LongDate.Text = "&D " + xlat["Print.LongDate"];
			Time.Text = "&t " + xlat["Print.Time"];
			ShortWeekday.Text = "&w " + xlat["Print.ShortWeekday"];
			LongWeekday.Text = "&W " + xlat["Print.LongWeekday"];
			Company.Text = "&U " + xlat["Print.Company"];
			Modified.Text = "&l " + xlat["Print.Modified"];

			// The risk-printing group and its two radio buttons get captions here, while their
			// values stay bound through collate.
			BoxRisiken.Text = xlat["Print.Risiken"];
			SinglePages.Text = xlat["Print.Single"];
			CollatePages.Text = xlat["Print.Multiple"];
		}

		private void Pagecount_Click(object sender, EventArgs e) { }

		private void pagenumber_Click(object sender, EventArgs e) { }

		private void ShortDate_Click(object sender, EventArgs e) { }

		private void ShortWeekday_Click(object sender, EventArgs e) { }

		private void Time_Click(object sender, EventArgs e) { }

		private void Wildcards_Click(object sender, EventArgs e) { }

		/// <summary>
		/// Releases the designer component container when disposing managed resources, then lets
		/// the base control dispose its children.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the control tree. Only TableLayoutPanel5 is added to the page, stacking
		/// HeaderBox, FooterBox, the placeholder legend and BoxRisiken in rows 0 to 3, with the two
		/// text rows sharing spare height 50/50.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			BoxRisiken = new GroupBox();
			SinglePages = new RadioButton();
			CollatePages = new RadioButton();
			TableLayoutPanel1 = new TableLayoutPanel();
			TableLayoutPanel2 = new TableLayoutPanel();
			Label1 = new Label();
			Label2 = new Label();
			Label3 = new Label();
			Label4 = new Label();
			Label5 = new Label();
			Label6 = new Label();
			Label7 = new Label();
			Label8 = new Label();
			Label9 = new Label();
			Label10 = new Label();
			Label11 = new Label();
			GroupBox1 = new GroupBox();
			TableLayoutPanel3 = new TableLayoutPanel();
			TextBox1 = new TextBox();
			Label12 = new Label();
			TextBox2 = new TextBox();
			TextBox3 = new TextBox();
			Label13 = new Label();
			Label14 = new Label();
			GroupBox2 = new GroupBox();
			TableLayoutPanel4 = new TableLayoutPanel();
			TextBox4 = new TextBox();
			Label15 = new Label();
			TextBox5 = new TextBox();
			Label16 = new Label();
			TextBox6 = new TextBox();
			Label17 = new Label();
			TableLayoutPanel5 = new TableLayoutPanel();
			TableLayoutPanel6 = new TableLayoutPanel();
			pagenumber = new Label();
			Wildcards = new Label();
			Company = new Label();
			Modified = new Label();
			LongWeekday = new Label();
			ShortDate = new Label();
			Time = new Label();
			ShortWeekday = new Label();
			LongDate = new Label();
			Pagecount = new Label();
			Filename = new Label();
			HeaderBox = new GroupBox();
			TableLayoutPanel7 = new TableLayoutPanel();
			HeaderRight = new TextBox();
			Left1 = new Label();
			HeaderCenter = new TextBox();
			HeaderLeft = new TextBox();
			Right1 = new Label();
			Center1 = new Label();
			FooterBox = new GroupBox();
			TableLayoutPanel8 = new TableLayoutPanel();
			FooterRight = new TextBox();
			Left2 = new Label();
			FooterCenter = new TextBox();
			Center2 = new Label();
			FooterLeft = new TextBox();
			Right2 = new Label();
			BoxRisiken.SuspendLayout();
			TableLayoutPanel1.SuspendLayout();
			TableLayoutPanel2.SuspendLayout();
			GroupBox1.SuspendLayout();
			TableLayoutPanel3.SuspendLayout();
			GroupBox2.SuspendLayout();
			TableLayoutPanel4.SuspendLayout();
			TableLayoutPanel5.SuspendLayout();
			TableLayoutPanel6.SuspendLayout();
			HeaderBox.SuspendLayout();
			TableLayoutPanel7.SuspendLayout();
			FooterBox.SuspendLayout();
			TableLayoutPanel8.SuspendLayout();
			SuspendLayout();
			//
			// BoxRisiken
			//
			BoxRisiken.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			BoxRisiken.Controls.Add(SinglePages);
			BoxRisiken.Controls.Add(CollatePages);
			BoxRisiken.Location = new Point(7, 237);
			BoxRisiken.Name = "BoxRisiken";
			BoxRisiken.Size = new System.Drawing.Size(418, 37);
			BoxRisiken.TabIndex = 27;
			BoxRisiken.TabStop = false;
			BoxRisiken.Text = "Druck der Risiken";
			//
			// SinglePages
			//
			SinglePages.Location = new Point(4, 16);
			SinglePages.Name = "SinglePages";
			SinglePages.Size = new System.Drawing.Size(164, 16);
			SinglePages.TabIndex = 1;
			SinglePages.Text = "Einzelseiten (1 Risiko/Seite)";
			//
			// CollatePages
			//
			CollatePages.Location = new Point(172, 16);
			CollatePages.Name = "CollatePages";
			CollatePages.Size = new System.Drawing.Size(184, 16);
			CollatePages.TabIndex = 2;
			CollatePages.Text = "Platzsparend zusammengefasst";
			//
			// TableLayoutPanel1
			//
			TableLayoutPanel1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TableLayoutPanel1.AutoSize = true;
			TableLayoutPanel1.ColumnCount = 1;
			TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200f));
			TableLayoutPanel1.Controls.Add(TableLayoutPanel2, 0, 2);
			TableLayoutPanel1.Controls.Add(GroupBox1, 0, 0);
			TableLayoutPanel1.Location = new Point(0, 0);
			TableLayoutPanel1.Name = "TableLayoutPanel1";
			TableLayoutPanel1.Padding = new System.Windows.Forms.Padding(4);
			TableLayoutPanel1.RowCount = 3;
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
			TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
			TableLayoutPanel1.Size = new System.Drawing.Size(200, 100);
			TableLayoutPanel1.TabIndex = 0;
			//
			// TableLayoutPanel2
			//
			TableLayoutPanel2.AutoSize = true;
			TableLayoutPanel2.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			TableLayoutPanel2.ColumnCount = 4;
			TableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel2.Controls.Add(Label1, 0, 1);
			TableLayoutPanel2.Controls.Add(Label2, 0, 0);
			TableLayoutPanel2.Controls.Add(Label3, 2, 3);
			TableLayoutPanel2.Controls.Add(Label4, 3, 1);
			TableLayoutPanel2.Controls.Add(Label5, 2, 2);
			TableLayoutPanel2.Controls.Add(Label6, 1, 1);
			TableLayoutPanel2.Controls.Add(Label7, 1, 3);
			TableLayoutPanel2.Controls.Add(Label8, 2, 1);
			TableLayoutPanel2.Controls.Add(Label9, 1, 2);
			TableLayoutPanel2.Controls.Add(Label10, 0, 2);
			TableLayoutPanel2.Controls.Add(Label11, 0, 3);
			TableLayoutPanel2.Location = new Point(4, 44);
			TableLayoutPanel2.Margin = new System.Windows.Forms.Padding(0);
			TableLayoutPanel2.Name = "TableLayoutPanel2";
			TableLayoutPanel2.RowCount = 4;
			TableLayoutPanel2.RowStyles.Add(new RowStyle());
			TableLayoutPanel2.RowStyles.Add(new RowStyle());
			TableLayoutPanel2.RowStyles.Add(new RowStyle());
			TableLayoutPanel2.RowStyles.Add(new RowStyle());
			TableLayoutPanel2.Size = new System.Drawing.Size(200, 52);
			TableLayoutPanel2.TabIndex = 0;
			//
			// Label1
			//
			Label1.AutoSize = true;
			Label1.CausesValidation = false;
			Label1.Location = new Point(2, 16);
			Label1.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label1.Name = "Label1";
			Label1.Size = new System.Drawing.Size(89, 13);
			Label1.TabIndex = 17;
			Label1.Text = "&p Seitennummer";
			Label1.UseMnemonic = false;
			//
			// Label2
			//
			Label2.AutoSize = true;
			TableLayoutPanel2.SetColumnSpan(Label2, 4);
			Label2.Location = new Point(2, 1);
			Label2.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label2.Name = "Label2";
			Label2.Size = new System.Drawing.Size(56, 13);
			Label2.TabIndex = 16;
			Label2.Text = "Platzhalter";
			//
			// Label3
			//
			Label3.AutoSize = true;
			Label3.CausesValidation = false;
			Label3.Location = new Point(183, 46);
			Label3.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label3.Name = "Label3";
			Label3.Size = new System.Drawing.Size(119, 13);
			Label3.TabIndex = 25;
			Label3.Text = "&U Unternehmensname";
			Label3.UseMnemonic = false;
			//
			// Label4
			//
			Label4.AutoSize = true;
			Label4.CausesValidation = false;
			Label4.Location = new Point(306, 16);
			Label4.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label4.Name = "Label4";
			Label4.Size = new System.Drawing.Size(121, 13);
			Label4.TabIndex = 26;
			Label4.Text = "&l letzte Änderung (kurz)";
			Label4.UseMnemonic = false;
			//
			// Label5
			//
			Label5.AutoSize = true;
			Label5.CausesValidation = false;
			Label5.Location = new Point(183, 31);
			Label5.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label5.Name = "Label5";
			Label5.Size = new System.Drawing.Size(109, 13);
			Label5.TabIndex = 23;
			Label5.Text = "&W Wochentag(lang)";
			Label5.UseMnemonic = false;
			//
			// Label6
			//
			Label6.AutoSize = true;
			Label6.CausesValidation = false;
			Label6.Location = new Point(95, 16);
			Label6.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label6.Name = "Label6";
			Label6.Size = new System.Drawing.Size(82, 13);
			Label6.TabIndex = 20;
			Label6.Text = "&d Datum (kurz)";
			Label6.UseMnemonic = false;
			//
			// Label7
			//
			Label7.AutoSize = true;
			Label7.CausesValidation = false;
			Label7.Location = new Point(95, 46);
			Label7.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label7.Name = "Label7";
			Label7.Size = new System.Drawing.Size(77, 13);
			Label7.TabIndex = 22;
			Label7.Text = "&t aktuelle Zeit";
			Label7.UseMnemonic = false;
			//
			// Label8
			//
			Label8.AutoSize = true;
			Label8.CausesValidation = false;
			Label8.Location = new Point(183, 16);
			Label8.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label8.Name = "Label8";
			Label8.Size = new System.Drawing.Size(106, 13);
			Label8.TabIndex = 24;
			Label8.Text = "&w Wochentag(kurz)";
			Label8.UseMnemonic = false;
			//
			// Label9
			//
			Label9.AutoSize = true;
			Label9.CausesValidation = false;
			Label9.Location = new Point(95, 31);
			Label9.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label9.Name = "Label9";
			Label9.Size = new System.Drawing.Size(84, 13);
			Label9.TabIndex = 21;
			Label9.Text = "&D Datum (lang)";
			Label9.UseMnemonic = false;
			//
			// Label10
			//
			Label10.AutoSize = true;
			Label10.CausesValidation = false;
			Label10.Location = new Point(2, 31);
			Label10.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label10.Name = "Label10";
			Label10.Size = new System.Drawing.Size(83, 13);
			Label10.TabIndex = 18;
			Label10.Text = "&n Seitenanzahl";
			Label10.UseMnemonic = false;
			//
			// Label11
			//
			Label11.AutoSize = true;
			Label11.CausesValidation = false;
			Label11.Location = new Point(2, 46);
			Label11.Margin = new System.Windows.Forms.Padding(2, 1, 2, 1);
			Label11.Name = "Label11";
			Label11.Size = new System.Drawing.Size(70, 13);
			Label11.TabIndex = 19;
			Label11.Text = "&f Dateiname";
			Label11.UseMnemonic = false;
			//
			// GroupBox1
			//
			GroupBox1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			GroupBox1.Controls.Add(TableLayoutPanel3);
			GroupBox1.Location = new Point(4, 4);
			GroupBox1.Margin = new System.Windows.Forms.Padding(0);
			GroupBox1.Name = "GroupBox1";
			GroupBox1.Size = new System.Drawing.Size(200, 20);
			GroupBox1.TabIndex = 14;
			GroupBox1.TabStop = false;
			GroupBox1.Text = "Kopfzeile";
			//
			// TableLayoutPanel3
			//
			TableLayoutPanel3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TableLayoutPanel3.ColumnCount = 3;
			TableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel3.Controls.Add(TextBox1, 2, 1);
			TableLayoutPanel3.Controls.Add(Label12, 0, 0);
			TableLayoutPanel3.Controls.Add(TextBox2, 1, 1);
			TableLayoutPanel3.Controls.Add(TextBox3, 0, 1);
			TableLayoutPanel3.Controls.Add(Label13, 2, 0);
			TableLayoutPanel3.Controls.Add(Label14, 1, 0);
			TableLayoutPanel3.Location = new Point(7, 12);
			TableLayoutPanel3.Name = "TableLayoutPanel3";
			TableLayoutPanel3.RowCount = 2;
			TableLayoutPanel3.RowStyles.Add(new RowStyle());
			TableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			TableLayoutPanel3.Size = new System.Drawing.Size(413, 5);
			TableLayoutPanel3.TabIndex = 28;
			//
			// TextBox1
			//
			TextBox1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TextBox1.Location = new Point(275, 17);
			TextBox1.Margin = new System.Windows.Forms.Padding(1);
			TextBox1.Multiline = true;
			TextBox1.Name = "TextBox1";
			TextBox1.Size = new System.Drawing.Size(137, 1);
			TextBox1.TabIndex = 3;
			TextBox1.TextAlign = HorizontalAlignment.Right;
			//
			// Label12
			//
			Label12.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			Label12.Location = new Point(3, 0);
			Label12.Name = "Label12";
			Label12.Size = new System.Drawing.Size(40, 16);
			Label12.TabIndex = 0;
			Label12.Text = "Links";
			Label12.TextAlign = ContentAlignment.MiddleLeft;
			//
			// TextBox2
			//
			TextBox2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TextBox2.Location = new Point(138, 17);
			TextBox2.Margin = new System.Windows.Forms.Padding(1);
			TextBox2.Multiline = true;
			TextBox2.Name = "TextBox2";
			TextBox2.Size = new System.Drawing.Size(135, 1);
			TextBox2.TabIndex = 2;
			TextBox2.TextAlign = HorizontalAlignment.Center;
			//
			// TextBox3
			//
			TextBox3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TextBox3.Location = new Point(1, 17);
			TextBox3.Margin = new System.Windows.Forms.Padding(1);
			TextBox3.Multiline = true;
			TextBox3.Name = "TextBox3";
			TextBox3.Size = new System.Drawing.Size(135, 1);
			TextBox3.TabIndex = 1;
			//
			// Label13
			//
			Label13.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
			Label13.Location = new Point(370, 0);
			Label13.Name = "Label13";
			Label13.Size = new System.Drawing.Size(40, 16);
			Label13.TabIndex = 2;
			Label13.Text = "Rechts";
			Label13.TextAlign = ContentAlignment.MiddleRight;
			//
			// Label14
			//
			Label14.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Label14.Location = new Point(140, 0);
			Label14.Name = "Label14";
			Label14.Size = new System.Drawing.Size(131, 16);
			Label14.TabIndex = 1;
			Label14.Text = "Mitte";
			Label14.TextAlign = ContentAlignment.MiddleCenter;
			//
			// GroupBox2
			//
			GroupBox2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			GroupBox2.Controls.Add(TableLayoutPanel4);
			GroupBox2.Location = new Point(4, 115);
			GroupBox2.Margin = new System.Windows.Forms.Padding(0);
			GroupBox2.Name = "GroupBox2";
			GroupBox2.Size = new System.Drawing.Size(427, 111);
			GroupBox2.TabIndex = 15;
			GroupBox2.TabStop = false;
			GroupBox2.Text = "Fußzeile";
			//
			// TableLayoutPanel4
			//
			TableLayoutPanel4.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TableLayoutPanel4.ColumnCount = 3;
			TableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel4.Controls.Add(TextBox4, 2, 1);
			TableLayoutPanel4.Controls.Add(Label15, 0, 0);
			TableLayoutPanel4.Controls.Add(TextBox5, 1, 1);
			TableLayoutPanel4.Controls.Add(Label16, 1, 0);
			TableLayoutPanel4.Controls.Add(TextBox6, 0, 1);
			TableLayoutPanel4.Controls.Add(Label17, 2, 0);
			TableLayoutPanel4.Location = new Point(6, 13);
			TableLayoutPanel4.Name = "TableLayoutPanel4";
			TableLayoutPanel4.RowCount = 2;
			TableLayoutPanel4.RowStyles.Add(new RowStyle());
			TableLayoutPanel4.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			TableLayoutPanel4.Size = new System.Drawing.Size(413, 92);
			TableLayoutPanel4.TabIndex = 29;
			//
			// TextBox4
			//
			TextBox4.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TextBox4.Location = new Point(275, 17);
			TextBox4.Margin = new System.Windows.Forms.Padding(1);
			TextBox4.Multiline = true;
			TextBox4.Name = "TextBox4";
			TextBox4.Size = new System.Drawing.Size(137, 74);
			TextBox4.TabIndex = 6;
			TextBox4.TextAlign = HorizontalAlignment.Right;
			//
			// Label15
			//
			Label15.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			Label15.Location = new Point(3, 0);
			Label15.Name = "Label15";
			Label15.Size = new System.Drawing.Size(40, 16);
			Label15.TabIndex = 6;
			Label15.Text = "Links";
			Label15.TextAlign = ContentAlignment.MiddleLeft;
			//
			// TextBox5
			//
			TextBox5.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TextBox5.Location = new Point(138, 17);
			TextBox5.Margin = new System.Windows.Forms.Padding(1);
			TextBox5.Multiline = true;
			TextBox5.Name = "TextBox5";
			TextBox5.Size = new System.Drawing.Size(135, 74);
			TextBox5.TabIndex = 5;
			TextBox5.TextAlign = HorizontalAlignment.Center;
			//
			// Label16
			//
			Label16.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Label16.Location = new Point(140, 0);
			Label16.Name = "Label16";
			Label16.Size = new System.Drawing.Size(131, 16);
			Label16.TabIndex = 7;
			Label16.Text = "Mitte";
			Label16.TextAlign = ContentAlignment.MiddleCenter;
			//
			// TextBox6
			//
			TextBox6.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TextBox6.Location = new Point(1, 17);
			TextBox6.Margin = new System.Windows.Forms.Padding(1);
			TextBox6.Multiline = true;
			TextBox6.Name = "TextBox6";
			TextBox6.Size = new System.Drawing.Size(135, 74);
			TextBox6.TabIndex = 4;
			//
			// Label17
			//
			Label17.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
			Label17.Location = new Point(370, 0);
			Label17.Name = "Label17";
			Label17.Size = new System.Drawing.Size(40, 16);
			Label17.TabIndex = 8;
			Label17.Text = "Rechts";
			Label17.TextAlign = ContentAlignment.MiddleRight;
			//
			// TableLayoutPanel5
			//
			TableLayoutPanel5.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TableLayoutPanel5.AutoSize = true;
			TableLayoutPanel5.ColumnCount = 1;
			TableLayoutPanel5.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 200f));
			TableLayoutPanel5.Controls.Add(TableLayoutPanel6, 0, 2);
			TableLayoutPanel5.Controls.Add(BoxRisiken, 0, 3);
			TableLayoutPanel5.Controls.Add(HeaderBox, 0, 0);
			TableLayoutPanel5.Controls.Add(FooterBox, 0, 1);
			TableLayoutPanel5.Location = new Point(0, 0);
			TableLayoutPanel5.Name = "TableLayoutPanel5";
			TableLayoutPanel5.Padding = new System.Windows.Forms.Padding(4);
			TableLayoutPanel5.RowCount = 4;
			TableLayoutPanel5.RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
			TableLayoutPanel5.RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
			TableLayoutPanel5.RowStyles.Add(new RowStyle());
			TableLayoutPanel5.RowStyles.Add(new RowStyle());
			TableLayoutPanel5.Size = new System.Drawing.Size(432, 281);
			TableLayoutPanel5.TabIndex = 28;
			//
			// TableLayoutPanel6
			//
			TableLayoutPanel6.AutoSize = true;
			TableLayoutPanel6.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			TableLayoutPanel6.ColumnCount = 4;
			TableLayoutPanel6.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel6.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel6.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel6.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel6.Controls.Add(pagenumber, 0, 1);
			TableLayoutPanel6.Controls.Add(Wildcards, 0, 0);
			TableLayoutPanel6.Controls.Add(Company, 2, 3);
			TableLayoutPanel6.Controls.Add(Modified, 3, 1);
			TableLayoutPanel6.Controls.Add(LongWeekday, 2, 2);
			TableLayoutPanel6.Controls.Add(ShortDate, 1, 1);
			TableLayoutPanel6.Controls.Add(Time, 1, 3);
			TableLayoutPanel6.Controls.Add(ShortWeekday, 2, 1);
			TableLayoutPanel6.Controls.Add(LongDate, 1, 2);
			TableLayoutPanel6.Controls.Add(Pagecount, 0, 2);
			TableLayoutPanel6.Controls.Add(Filename, 0, 3);
			TableLayoutPanel6.Location = new Point(4, 182);
			TableLayoutPanel6.Margin = new System.Windows.Forms.Padding(0);
			TableLayoutPanel6.Name = "TableLayoutPanel6";
			TableLayoutPanel6.RowCount = 4;
			TableLayoutPanel6.RowStyles.Add(new RowStyle());
			TableLayoutPanel6.RowStyles.Add(new RowStyle());
			TableLayoutPanel6.RowStyles.Add(new RowStyle());
			TableLayoutPanel6.RowStyles.Add(new RowStyle());
			TableLayoutPanel6.Size = new System.Drawing.Size(424, 52);
			TableLayoutPanel6.TabIndex = 0;
			//
			// pagenumber
			//
			pagenumber.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			pagenumber.AutoSize = true;
			pagenumber.CausesValidation = false;
			pagenumber.Location = new Point(2, 13);
			pagenumber.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			pagenumber.Name = "pagenumber";
			pagenumber.Size = new System.Drawing.Size(89, 13);
			pagenumber.TabIndex = 17;
			pagenumber.Text = "&p Seitennummer";
			pagenumber.UseMnemonic = false;
			//
			// Wildcards
			//
			Wildcards.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Wildcards.AutoSize = true;
			TableLayoutPanel6.SetColumnSpan(Wildcards, 4);
			Wildcards.Location = new Point(2, 0);
			Wildcards.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			Wildcards.Name = "Wildcards";
			Wildcards.Size = new System.Drawing.Size(425, 13);
			Wildcards.TabIndex = 16;
			Wildcards.Text = "Platzhalter";
			//
			// Company
			//
			Company.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Company.AutoSize = true;
			Company.CausesValidation = false;
			Company.Location = new Point(183, 39);
			Company.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			Company.Name = "Company";
			Company.Size = new System.Drawing.Size(119, 13);
			Company.TabIndex = 25;
			Company.Text = "&U Unternehmensname";
			Company.UseMnemonic = false;
			//
			// Modified
			//
			Modified.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Modified.AutoSize = true;
			Modified.CausesValidation = false;
			Modified.Location = new Point(306, 13);
			Modified.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			Modified.Name = "Modified";
			Modified.Size = new System.Drawing.Size(121, 13);
			Modified.TabIndex = 26;
			Modified.Text = "&l letzte Änderung (kurz)";
			Modified.UseMnemonic = false;
			//
			// LongWeekday
			//
			LongWeekday.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			LongWeekday.AutoSize = true;
			LongWeekday.CausesValidation = false;
			LongWeekday.Location = new Point(183, 26);
			LongWeekday.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			LongWeekday.Name = "LongWeekday";
			LongWeekday.Size = new System.Drawing.Size(119, 13);
			LongWeekday.TabIndex = 23;
			LongWeekday.Text = "&W Wochentag(lang)";
			LongWeekday.UseMnemonic = false;
			//
			// ShortDate
			//
			ShortDate.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			ShortDate.AutoSize = true;
			ShortDate.CausesValidation = false;
			ShortDate.Location = new Point(95, 13);
			ShortDate.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			ShortDate.Name = "ShortDate";
			ShortDate.Size = new System.Drawing.Size(84, 13);
			ShortDate.TabIndex = 20;
			ShortDate.Text = "&d Datum (kurz)";
			ShortDate.UseMnemonic = false;
			//
			// Time
			//
			Time.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Time.AutoSize = true;
			Time.CausesValidation = false;
			Time.Location = new Point(95, 39);
			Time.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			Time.Name = "Time";
			Time.Size = new System.Drawing.Size(84, 13);
			Time.TabIndex = 22;
			Time.Text = "&t aktuelle Zeit";
			Time.UseMnemonic = false;
			//
			// ShortWeekday
			//
			ShortWeekday.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			ShortWeekday.AutoSize = true;
			ShortWeekday.CausesValidation = false;
			ShortWeekday.Location = new Point(183, 13);
			ShortWeekday.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			ShortWeekday.Name = "ShortWeekday";
			ShortWeekday.Size = new System.Drawing.Size(119, 13);
			ShortWeekday.TabIndex = 24;
			ShortWeekday.Text = "&w Wochentag(kurz)";
			ShortWeekday.UseMnemonic = false;
			//
			// LongDate
			//
			LongDate.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			LongDate.AutoSize = true;
			LongDate.CausesValidation = false;
			LongDate.Location = new Point(95, 26);
			LongDate.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			LongDate.Name = "LongDate";
			LongDate.Size = new System.Drawing.Size(84, 13);
			LongDate.TabIndex = 21;
			LongDate.Text = "&D Datum (lang)";
			LongDate.UseMnemonic = false;
			//
			// Pagecount
			//
			Pagecount.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Pagecount.AutoSize = true;
			Pagecount.CausesValidation = false;
			Pagecount.Location = new Point(2, 26);
			Pagecount.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			Pagecount.Name = "Pagecount";
			Pagecount.Size = new System.Drawing.Size(89, 13);
			Pagecount.TabIndex = 18;
			Pagecount.Text = "&n Seitenanzahl";
			Pagecount.UseMnemonic = false;
			//
			// Filename
			//
			Filename.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Filename.AutoSize = true;
			Filename.CausesValidation = false;
			Filename.Location = new Point(2, 39);
			Filename.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			Filename.Name = "Filename";
			Filename.Size = new System.Drawing.Size(89, 13);
			Filename.TabIndex = 19;
			Filename.Text = "&f Dateiname";
			Filename.UseMnemonic = false;
			//
			// HeaderBox
			//
			HeaderBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			HeaderBox.Controls.Add(TableLayoutPanel7);
			HeaderBox.Location = new Point(4, 4);
			HeaderBox.Margin = new System.Windows.Forms.Padding(0);
			HeaderBox.Name = "HeaderBox";
			HeaderBox.Size = new System.Drawing.Size(424, 89);
			HeaderBox.TabIndex = 14;
			HeaderBox.TabStop = false;
			HeaderBox.Text = "Kopfzeile";
			//
			// TableLayoutPanel7
			//
			TableLayoutPanel7.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TableLayoutPanel7.ColumnCount = 3;
			TableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel7.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel7.Controls.Add(HeaderRight, 2, 1);
			TableLayoutPanel7.Controls.Add(Left1, 0, 0);
			TableLayoutPanel7.Controls.Add(HeaderCenter, 1, 1);
			TableLayoutPanel7.Controls.Add(HeaderLeft, 0, 1);
			TableLayoutPanel7.Controls.Add(Right1, 2, 0);
			TableLayoutPanel7.Controls.Add(Center1, 1, 0);
			TableLayoutPanel7.Location = new Point(7, 12);
			TableLayoutPanel7.Name = "TableLayoutPanel7";
			TableLayoutPanel7.RowCount = 2;
			TableLayoutPanel7.RowStyles.Add(new RowStyle());
			TableLayoutPanel7.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			TableLayoutPanel7.Size = new System.Drawing.Size(410, 74);
			TableLayoutPanel7.TabIndex = 28;
			//
			// HeaderRight
			//
			HeaderRight.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			HeaderRight.Location = new Point(273, 17);
			HeaderRight.Margin = new System.Windows.Forms.Padding(1);
			HeaderRight.Multiline = true;
			HeaderRight.Name = "HeaderRight";
			HeaderRight.Size = new System.Drawing.Size(136, 56);
			HeaderRight.TabIndex = 3;
			HeaderRight.TextAlign = HorizontalAlignment.Right;
			//
			// Left1
			//
			Left1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			Left1.Location = new Point(3, 0);
			Left1.Name = "Left1";
			Left1.Size = new System.Drawing.Size(40, 16);
			Left1.TabIndex = 0;
			Left1.Text = "Links";
			Left1.TextAlign = ContentAlignment.MiddleLeft;
			//
			// HeaderCenter
			//
			HeaderCenter.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			HeaderCenter.Location = new Point(137, 17);
			HeaderCenter.Margin = new System.Windows.Forms.Padding(1);
			HeaderCenter.Multiline = true;
			HeaderCenter.Name = "HeaderCenter";
			HeaderCenter.Size = new System.Drawing.Size(134, 56);
			HeaderCenter.TabIndex = 2;
			HeaderCenter.TextAlign = HorizontalAlignment.Center;
			//
			// HeaderLeft
			//
			HeaderLeft.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			HeaderLeft.Location = new Point(1, 17);
			HeaderLeft.Margin = new System.Windows.Forms.Padding(1);
			HeaderLeft.Multiline = true;
			HeaderLeft.Name = "HeaderLeft";
			HeaderLeft.Size = new System.Drawing.Size(134, 56);
			HeaderLeft.TabIndex = 1;
			//
			// Right1
			//
			Right1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
			Right1.Location = new Point(367, 0);
			Right1.Name = "Right1";
			Right1.Size = new System.Drawing.Size(40, 16);
			Right1.TabIndex = 2;
			Right1.Text = "Rechts";
			Right1.TextAlign = ContentAlignment.MiddleRight;
			//
			// Center1
			//
			Center1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Center1.Location = new Point(139, 0);
			Center1.Name = "Center1";
			Center1.Size = new System.Drawing.Size(130, 16);
			Center1.TabIndex = 1;
			Center1.Text = "Mitte";
			Center1.TextAlign = ContentAlignment.MiddleCenter;
			//
			// FooterBox
			//
			FooterBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			FooterBox.Controls.Add(TableLayoutPanel8);
			FooterBox.Location = new Point(4, 93);
			FooterBox.Margin = new System.Windows.Forms.Padding(0);
			FooterBox.Name = "FooterBox";
			FooterBox.Size = new System.Drawing.Size(424, 89);
			FooterBox.TabIndex = 15;
			FooterBox.TabStop = false;
			FooterBox.Text = "Fußzeile";
			//
			// TableLayoutPanel8
			//
			TableLayoutPanel8.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			TableLayoutPanel8.ColumnCount = 3;
			TableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel8.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33333f));
			TableLayoutPanel8.Controls.Add(FooterRight, 2, 1);
			TableLayoutPanel8.Controls.Add(Left2, 0, 0);
			TableLayoutPanel8.Controls.Add(FooterCenter, 1, 1);
			TableLayoutPanel8.Controls.Add(Center2, 1, 0);
			TableLayoutPanel8.Controls.Add(FooterLeft, 0, 1);
			TableLayoutPanel8.Controls.Add(Right2, 2, 0);
			TableLayoutPanel8.Location = new Point(6, 13);
			TableLayoutPanel8.Name = "TableLayoutPanel8";
			TableLayoutPanel8.RowCount = 2;
			TableLayoutPanel8.RowStyles.Add(new RowStyle());
			TableLayoutPanel8.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			TableLayoutPanel8.Size = new System.Drawing.Size(410, 70);
			TableLayoutPanel8.TabIndex = 29;
			//
			// FooterRight
			//
			FooterRight.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			FooterRight.Location = new Point(273, 17);
			FooterRight.Margin = new System.Windows.Forms.Padding(1);
			FooterRight.Multiline = true;
			FooterRight.Name = "FooterRight";
			FooterRight.Size = new System.Drawing.Size(136, 52);
			FooterRight.TabIndex = 6;
			FooterRight.TextAlign = HorizontalAlignment.Right;
			//
			// Left2
			//
			Left2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			Left2.Location = new Point(3, 0);
			Left2.Name = "Left2";
			Left2.Size = new System.Drawing.Size(40, 16);
			Left2.TabIndex = 6;
			Left2.Text = "Links";
			Left2.TextAlign = ContentAlignment.MiddleLeft;
			//
			// FooterCenter
			//
			FooterCenter.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			FooterCenter.Location = new Point(137, 17);
			FooterCenter.Margin = new System.Windows.Forms.Padding(1);
			FooterCenter.Multiline = true;
			FooterCenter.Name = "FooterCenter";
			FooterCenter.Size = new System.Drawing.Size(134, 52);
			FooterCenter.TabIndex = 5;
			FooterCenter.TextAlign = HorizontalAlignment.Center;
			//
			// Center2
			//
			Center2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			Center2.Location = new Point(139, 0);
			Center2.Name = "Center2";
			Center2.Size = new System.Drawing.Size(130, 16);
			Center2.TabIndex = 7;
			Center2.Text = "Mitte";
			Center2.TextAlign = ContentAlignment.MiddleCenter;
			//
			// FooterLeft
			//
			FooterLeft.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			FooterLeft.Location = new Point(1, 17);
			FooterLeft.Margin = new System.Windows.Forms.Padding(1);
			FooterLeft.Multiline = true;
			FooterLeft.Name = "FooterLeft";
			FooterLeft.Size = new System.Drawing.Size(134, 52);
			FooterLeft.TabIndex = 4;
			//
			// Right2
			//
			Right2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
			Right2.Location = new Point(367, 0);
			Right2.Name = "Right2";
			Right2.Size = new System.Drawing.Size(40, 16);
			Right2.TabIndex = 8;
			Right2.Text = "Rechts";
			Right2.TextAlign = ContentAlignment.MiddleRight;
			//
			// PrintOptionsPage
			//
			Controls.Add(TableLayoutPanel5);
			Name = "PrintOptionsPage";
			Size = new System.Drawing.Size(435, 284);
			BoxRisiken.ResumeLayout(false);
			TableLayoutPanel1.ResumeLayout(false);
			TableLayoutPanel1.PerformLayout();
			TableLayoutPanel2.ResumeLayout(false);
			TableLayoutPanel2.PerformLayout();
			GroupBox1.ResumeLayout(false);
			TableLayoutPanel3.ResumeLayout(false);
			TableLayoutPanel3.PerformLayout();
			GroupBox2.ResumeLayout(false);
			TableLayoutPanel4.ResumeLayout(false);
			TableLayoutPanel4.PerformLayout();
			TableLayoutPanel5.ResumeLayout(false);
			TableLayoutPanel5.PerformLayout();
			TableLayoutPanel6.ResumeLayout(false);
			TableLayoutPanel6.PerformLayout();
			HeaderBox.ResumeLayout(false);
			TableLayoutPanel7.ResumeLayout(false);
			TableLayoutPanel7.PerformLayout();
			FooterBox.ResumeLayout(false);
			TableLayoutPanel8.ResumeLayout(false);
			TableLayoutPanel8.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
