/*
 * Edits a list of preventive measures: the list box names each measure, and the fields beside it
 * show the selected one. ToForm takes the caller's Massnahmen collection, makes sure it holds at
 * least one entry and selects one. From then on, each change of selection first writes the form
 * back into the measure at lastsel and then loads the new one through the shared Transferer.
 * fromform writes pending edits of the shown measure without changing the selection. Names typed
 * into the two person combo boxes go to the Mitarbeiter list, whose AddName event puts them into
 * both boxes.
 */
using Evdavik;
using Evdavik.Basics;
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Tools;
using Evdavik.TransferItems;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using teldarel.common;

namespace norlebex.StraPos.forms
{
	public class RisikoPraeventiveMassnahme : BaseControl, ICultureChanged
	{
		private IContainer components;

		private TextBox angefalleneKosten;

		private RadioButton Art1;

		private RadioButton Art2;

		private TextBox AusschoepfungInhaltlich;

		private TextBox AusschoepfungZeitlich;

		private GroupBox Ausschöpfung;

		private TextBox Bezeichnung;

		private Button ButtonDelete;

		private Button ButtonNew;

		private TextBox Durchfuehrung_Beginn;

		private ComboBox Durchfuehrung_durch;

		private TextBox Durchfuehrung_Ende;

		private TextBox einfuehrungskosten;

		private TextBox Freigegeben_am;

		private ComboBox Freigegeben_durch;

		private GroupBox GroupBox1;

		private GroupBox GroupBox2;

		private GroupBox GroupBox3;

		private GroupBox GroupBox4;

		private GroupBox GroupBox6;

		private GroupBox GroupBox7;

		private GroupBox GroupBox8;

		private Label Label1;

		private Label Label10;

		private Label Label3;

		private Label Label4;

		private Label Label5;

		private Label Label6;

		private Label Label7;

		private Label Label8;

		private Label Label9;

		private ListBox ListBoxMassnahmen;

		private Panel Panel1;

		private RadioButton Status1;

		private RadioButton Status2;

		private RadioButton Status3;

		private RadioButton Status4;

		private Label waehrung1;

		private Label waehrung2;

		private TextBox wechselwirkungen;

		private TextBox Zielsetzung;

		/// <summary>
		/// Tab strip built in the constructor from tabitems and cursel; ToForm sets its Data.
		/// </summary>
		internal readonly ColoredTabControl CTab;

		/// <summary>
		/// Binds each input control to a named member of whichever measure is currently set as its
		/// container; exchange re-targets it.
		/// </summary>
		private readonly Transferer transfer;

		/// <summary>
		/// Maps Art1 to 1 and Art2 to 2; status maps Status1..Status4 to 1..4.
		/// </summary>
		public readonly RadioCollection<int> art;

		public readonly RadioCollection<int> status;

		/// <summary>
		/// The collection passed to ToForm, kept and edited in place by the new and delete buttons.
		/// </summary>
		private Massnahmen massnahmen;

		/// <summary>
		/// Index of the measure the form currently shows; -1 means none is bound, so no write-back
		/// happens.
		/// </summary>
		private int lastsel;

		/// <summary>
		/// Null until SetMitarbeiter runs.
		/// </summary>
		private Mitarbeiter mitarbeiter;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(RisikoPraeventiveMassnahme));
			GroupBox1 = new GroupBox();
			wechselwirkungen = new TextBox();
			Label3 = new Label();
			Bezeichnung = new TextBox();
			Zielsetzung = new TextBox();
			Label4 = new Label();
			GroupBox3 = new GroupBox();
			Art2 = new RadioButton();
			Art1 = new RadioButton();
			GroupBox4 = new GroupBox();
			Status4 = new RadioButton();
			Status3 = new RadioButton();
			Status2 = new RadioButton();
			Status1 = new RadioButton();
			GroupBox6 = new GroupBox();
			Durchfuehrung_durch = new ComboBox();
			Durchfuehrung_Ende = new TextBox();
			Durchfuehrung_Beginn = new TextBox();
			Label6 = new Label();
			Label5 = new Label();
			Label1 = new Label();
			GroupBox7 = new GroupBox();
			waehrung1 = new Label();
			einfuehrungskosten = new TextBox();
			GroupBox8 = new GroupBox();
			Freigegeben_durch = new ComboBox();
			Freigegeben_am = new TextBox();
			Label7 = new Label();
			Label8 = new Label();
			ListBoxMassnahmen = new ListBox();
			Panel1 = new Panel();
			ButtonNew = new Button();
			ButtonDelete = new Button();
			GroupBox2 = new GroupBox();
			waehrung2 = new Label();
			angefalleneKosten = new TextBox();
			Ausschöpfung = new GroupBox();
			AusschoepfungZeitlich = new TextBox();
			AusschoepfungInhaltlich = new TextBox();
			Label9 = new Label();
			Label10 = new Label();
			GroupBox1.SuspendLayout();
			GroupBox3.SuspendLayout();
			GroupBox4.SuspendLayout();
			GroupBox6.SuspendLayout();
			GroupBox7.SuspendLayout();
			GroupBox8.SuspendLayout();
			GroupBox2.SuspendLayout();
			Ausschöpfung.SuspendLayout();
			SuspendLayout();
			GroupBox1.BackColor = Color.Transparent;
			GroupBox1.Controls.Add(wechselwirkungen);
			GroupBox1.Location = new Point(207, 198);
			GroupBox1.Name = "GroupBox1";
			GroupBox1.Size = new Size(464, 114);
			GroupBox1.TabIndex = 9;
			GroupBox1.TabStop = false;
			GroupBox1.Text = "Beschreibung und Wechselwirkungen";
			wechselwirkungen.AcceptsReturn = true;
			wechselwirkungen.Location = new Point(7, 16);
			wechselwirkungen.Multiline = true;
			wechselwirkungen.Name = "wechselwirkungen";
			wechselwirkungen.ScrollBars = ScrollBars.Vertical;
			wechselwirkungen.Size = new Size(449, 89);
			wechselwirkungen.TabIndex = 1;
			Label3.BackColor = Color.Transparent;
			Label3.Location = new Point(207, 45);
			Label3.Name = "Label3";
			Label3.Size = new Size(100, 16);
			Label3.TabIndex = 5;
			Label3.Text = "Bezeichnung";
			Bezeichnung.Location = new Point(343, 41);
			Bezeichnung.Name = "Bezeichnung";
			Bezeichnung.Size = new Size(264, 20);
			Bezeichnung.TabIndex = 4;
			Bezeichnung.TextChanged += new EventHandler(Bezeichnung_TextChanged);
			Zielsetzung.Location = new Point(343, 65);
			Zielsetzung.Name = "Zielsetzung";
			Zielsetzung.Size = new Size(264, 20);
			Zielsetzung.TabIndex = 5;
			Label4.BackColor = Color.Transparent;
			Label4.Location = new Point(207, 65);
			Label4.Name = "Label4";
			Label4.Size = new Size(100, 16);
			Label4.TabIndex = 7;
			Label4.Text = "Zielsetzung";
			GroupBox3.BackColor = Color.Transparent;
			GroupBox3.Controls.Add(Art2);
			GroupBox3.Controls.Add(Art1);
			GroupBox3.Location = new Point(207, 88);
			GroupBox3.Name = "GroupBox3";
			GroupBox3.Size = new Size(108, 105);
			GroupBox3.TabIndex = 6;
			GroupBox3.TabStop = false;
			GroupBox3.Text = "Art";
			Art2.Location = new Point(11, 34);
			Art2.Name = "Art2";
			Art2.Size = new Size(90, 24);
			Art2.TabIndex = 1;
			Art2.Text = "ohne Projekt";
			Art1.Location = new Point(11, 16);
			Art1.Name = "Art1";
			Art1.Size = new Size(87, 24);
			Art1.TabIndex = 0;
			Art1.TabStop = true;
			Art1.Text = "mit Projekt";
			GroupBox4.BackColor = Color.Transparent;
			GroupBox4.Controls.Add(Status4);
			GroupBox4.Controls.Add(Status3);
			GroupBox4.Controls.Add(Status2);
			GroupBox4.Controls.Add(Status1);
			GroupBox4.Location = new Point(323, 88);
			GroupBox4.Name = "GroupBox4";
			GroupBox4.Size = new Size(128, 105);
			GroupBox4.TabIndex = 7;
			GroupBox4.TabStop = false;
			GroupBox4.Text = "Status";
			Status4.Location = new Point(8, 75);
			Status4.Name = "Status4";
			Status4.Size = new Size(112, 21);
			Status4.TabIndex = 3;
			Status4.Text = "angedacht";
			Status3.Location = new Point(8, 52);
			Status3.Name = "Status3";
			Status3.Size = new Size(112, 24);
			Status3.TabIndex = 2;
			Status3.Text = "konkrete Planung";
			Status2.Location = new Point(8, 31);
			Status2.Name = "Status2";
			Status2.Size = new Size(112, 24);
			Status2.TabIndex = 1;
			Status2.Text = "in Einführung";
			Status1.Location = new Point(8, 16);
			Status1.Name = "Status1";
			Status1.Size = new Size(112, 16);
			Status1.TabIndex = 0;
			Status1.TabStop = true;
			Status1.Text = "vorhanden";
			GroupBox6.BackColor = Color.Transparent;
			GroupBox6.Controls.Add(Durchfuehrung_durch);
			GroupBox6.Controls.Add(Durchfuehrung_Ende);
			GroupBox6.Controls.Add(Durchfuehrung_Beginn);
			GroupBox6.Controls.Add(Label6);
			GroupBox6.Controls.Add(Label5);
			GroupBox6.Controls.Add(Label1);
			GroupBox6.Location = new Point(207, 362);
			GroupBox6.Name = "GroupBox6";
			GroupBox6.Size = new Size(464, 48);
			GroupBox6.TabIndex = 11;
			GroupBox6.TabStop = false;
			GroupBox6.Text = "Durchführung";
			Durchfuehrung_durch.Location = new Point(328, 20);
			Durchfuehrung_durch.Name = "Durchfuehrung_durch";
			Durchfuehrung_durch.Size = new Size(128, 21);
			Durchfuehrung_durch.TabIndex = 9;
			Durchfuehrung_durch.Leave += new EventHandler(Name_Leave);
			Durchfuehrung_Ende.Location = new Point(192, 20);
			Durchfuehrung_Ende.Name = "Durchfuehrung_Ende";
			Durchfuehrung_Ende.Size = new Size(80, 20);
			Durchfuehrung_Ende.TabIndex = 8;
			Durchfuehrung_Beginn.Location = new Point(64, 20);
			Durchfuehrung_Beginn.Name = "Durchfuehrung_Beginn";
			Durchfuehrung_Beginn.Size = new Size(80, 20);
			Durchfuehrung_Beginn.TabIndex = 7;
			Label6.Location = new Point(148, 24);
			Label6.Name = "Label6";
			Label6.Size = new Size(32, 16);
			Label6.TabIndex = 6;
			Label6.Text = "Ende";
			Label5.Location = new Point(16, 24);
			Label5.Name = "Label5";
			Label5.Size = new Size(40, 16);
			Label5.TabIndex = 4;
			Label5.Text = "Beginn";
			Label1.Location = new Point(280, 24);
			Label1.Name = "Label1";
			Label1.Size = new Size(40, 16);
			Label1.TabIndex = 2;
			Label1.Text = "durch";
			GroupBox7.BackColor = Color.Transparent;
			GroupBox7.Controls.Add(waehrung1);
			GroupBox7.Controls.Add(einfuehrungskosten);
			GroupBox7.Location = new Point(206, 468);
			GroupBox7.Name = "GroupBox7";
			GroupBox7.Size = new Size(226, 48);
			GroupBox7.TabIndex = 13;
			GroupBox7.TabStop = false;
			GroupBox7.Text = "Geplante Kosten der Einführung";
			waehrung1.Location = new Point(168, 20);
			waehrung1.Name = "waehrung1";
			waehrung1.Size = new Size(48, 16);
			waehrung1.TabIndex = 2;
			waehrung1.Text = "waehrung";
			einfuehrungskosten.Location = new Point(8, 20);
			einfuehrungskosten.Name = "einfuehrungskosten";
			einfuehrungskosten.Size = new Size(148, 20);
			einfuehrungskosten.TabIndex = 1;
			einfuehrungskosten.TextAlign = HorizontalAlignment.Right;
			GroupBox8.BackColor = Color.Transparent;
			GroupBox8.Controls.Add(Freigegeben_durch);
			GroupBox8.Controls.Add(Freigegeben_am);
			GroupBox8.Controls.Add(Label7);
			GroupBox8.Controls.Add(Label8);
			GroupBox8.Location = new Point(206, 313);
			GroupBox8.Name = "GroupBox8";
			GroupBox8.Size = new Size(464, 48);
			GroupBox8.TabIndex = 10;
			GroupBox8.TabStop = false;
			GroupBox8.Text = "Freigegeben";
			Freigegeben_durch.Location = new Point(192, 20);
			Freigegeben_durch.Name = "Freigegeben_durch";
			Freigegeben_durch.Size = new Size(144, 21);
			Freigegeben_durch.TabIndex = 6;
			Freigegeben_durch.Leave += new EventHandler(Name_Leave);
			Freigegeben_am.Location = new Point(64, 20);
			Freigegeben_am.Name = "Freigegeben_am";
			Freigegeben_am.Size = new Size(80, 20);
			Freigegeben_am.TabIndex = 5;
			Label7.Location = new Point(16, 24);
			Label7.Name = "Label7";
			Label7.Size = new Size(28, 16);
			Label7.TabIndex = 4;
			Label7.Text = "am";
			Label8.Location = new Point(148, 24);
			Label8.Name = "Label8";
			Label8.Size = new Size(40, 16);
			Label8.TabIndex = 2;
			Label8.Text = "durch";
			ListBoxMassnahmen.Location = new Point(14, 45);
			ListBoxMassnahmen.Name = "ListBoxMassnahmen";
			ListBoxMassnahmen.Size = new Size(164, 160);
			ListBoxMassnahmen.TabIndex = 1;
			ListBoxMassnahmen.SelectedIndexChanged += new EventHandler(ListBoxMassnahmen_SelectedIndexChanged);
			Panel1.BorderStyle = BorderStyle.FixedSingle;
			Panel1.Location = new Point(192, 43);
			Panel1.Name = "Panel1";
			Panel1.Size = new Size(2, 480);
			Panel1.TabIndex = 16;
			ButtonNew.BackColor = Color.FromArgb(205, 245, 235);
			ButtonNew.Font = new Font("Arial", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
			ButtonNew.Location = new Point(16, 218);
			ButtonNew.Name = "ButtonNew";
			ButtonNew.Size = new Size(107, 28);
			ButtonNew.TabIndex = 2;
			ButtonNew.Text = "Neue Maßnahme";
			ButtonNew.UseVisualStyleBackColor = false;
			ButtonNew.Click += new EventHandler(ButtonNew_Click);
			ButtonDelete.BackColor = Color.FromArgb(205, 245, 235);
			ButtonDelete.Image = (Image)componentResourceManager.GetObject("ButtonDelete.Image");
			ButtonDelete.Location = new Point(141, 218);
			ButtonDelete.Name = "ButtonDelete";
			ButtonDelete.Size = new Size(33, 28);
			ButtonDelete.TabIndex = 3;
			ButtonDelete.UseVisualStyleBackColor = false;
			ButtonDelete.Click += new EventHandler(ButtonDelete_Click);
			GroupBox2.BackColor = Color.Transparent;
			GroupBox2.Controls.Add(waehrung2);
			GroupBox2.Controls.Add(angefalleneKosten);
			GroupBox2.Location = new Point(439, 468);
			GroupBox2.Name = "GroupBox2";
			GroupBox2.Size = new Size(235, 48);
			GroupBox2.TabIndex = 17;
			GroupBox2.TabStop = false;
			GroupBox2.Text = "Bisher angefallene Kosten der Einführung";
			waehrung2.Location = new Point(168, 20);
			waehrung2.Name = "waehrung2";
			waehrung2.Size = new Size(48, 16);
			waehrung2.TabIndex = 2;
			waehrung2.Text = "waehrung";
			angefalleneKosten.Location = new Point(8, 20);
			angefalleneKosten.Name = "angefalleneKosten";
			angefalleneKosten.Size = new Size(148, 20);
			angefalleneKosten.TabIndex = 1;
			angefalleneKosten.TextAlign = HorizontalAlignment.Right;
			Ausschöpfung.BackColor = Color.Transparent;
			Ausschöpfung.Controls.Add(AusschoepfungZeitlich);
			Ausschöpfung.Controls.Add(AusschoepfungInhaltlich);
			Ausschöpfung.Controls.Add(Label9);
			Ausschöpfung.Controls.Add(Label10);
			Ausschöpfung.Location = new Point(206, 415);
			Ausschöpfung.Name = "Ausschöpfung";
			Ausschöpfung.Size = new Size(467, 48);
			Ausschöpfung.TabIndex = 18;
			Ausschöpfung.TabStop = false;
			Ausschöpfung.Text = "Ausschöpfung";
			AusschoepfungZeitlich.Location = new Point(192, 21);
			AusschoepfungZeitlich.Name = "AusschoepfungZeitlich";
			AusschoepfungZeitlich.Size = new Size(78, 20);
			AusschoepfungZeitlich.TabIndex = 10;
			AusschoepfungInhaltlich.Location = new Point(64, 21);
			AusschoepfungInhaltlich.Name = "AusschoepfungInhaltlich";
			AusschoepfungInhaltlich.Size = new Size(80, 20);
			AusschoepfungInhaltlich.TabIndex = 9;
			Label9.Location = new Point(16, 22);
			Label9.Name = "Label9";
			Label9.Size = new Size(58, 16);
			Label9.TabIndex = 8;
			Label9.Text = "inhaltlich";
			Label10.Location = new Point(151, 24);
			Label10.Name = "Label10";
			Label10.Size = new Size(40, 16);
			Label10.TabIndex = 7;
			Label10.Text = "zeitlich";
			AutoScroll = true;
			Controls.Add(Ausschöpfung);
			Controls.Add(GroupBox2);
			Controls.Add(ButtonDelete);
			Controls.Add(ButtonNew);
			Controls.Add(Panel1);
			Controls.Add(ListBoxMassnahmen);
			Controls.Add(GroupBox8);
			Controls.Add(GroupBox7);
			Controls.Add(GroupBox6);
			Controls.Add(GroupBox4);
			Controls.Add(GroupBox3);
			Controls.Add(Zielsetzung);
			Controls.Add(Label4);
			Controls.Add(Bezeichnung);
			Controls.Add(Label3);
			Controls.Add(GroupBox1);
			Name = "RisikoPraeventiveMassnahme";
			Size = new Size(682, 526);
			GroupBox1.ResumeLayout(false);
			GroupBox1.PerformLayout();
			GroupBox3.ResumeLayout(false);
			GroupBox4.ResumeLayout(false);
			GroupBox6.ResumeLayout(false);
			GroupBox6.PerformLayout();
			GroupBox7.ResumeLayout(false);
			GroupBox7.PerformLayout();
			GroupBox8.ResumeLayout(false);
			GroupBox8.PerformLayout();
			GroupBox2.ResumeLayout(false);
			GroupBox2.PerformLayout();
			Ausschöpfung.ResumeLayout(false);
			Ausschöpfung.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}

		public RisikoPraeventiveMassnahme(string[] tabitems, int cursel)
		{
			InitializeComponent();
			lastsel = -1;
			CTab = new ColoredTabControl(tabitems, cursel)
			{
				Anchor = AnchorStyles.Top | AnchorStyles.Left,
				Location = new Point(16, 4),
				Name = "CTab",
				TabIndex = 0
			};
			Controls.Add(CTab);
			art = new RadioCollection<int>();
			art.add(Art1, 1);
			art.add(Art2, 2);
			status = new RadioCollection<int>();
			status.add(Status1, 1);
			status.add(Status2, 2);
			status.add(Status3, 3);
			status.add(Status4, 4);
			// Each reference string names the member of the measure that a control maps to; the
			// radio entries take the first button plus its value collection.
			transfer = new Transferer(this);
			transfer.add(new TransferItem(Bezeichnung, null, "_bezeichnung"));
			transfer.add(new TransferItem(Zielsetzung, null, "zielsetzung"));
			transfer.add(new TransferRadio<int>(Art1, art, null, "Art"));
			transfer.add(new TransferRadio<int>(Status1, status, null, "Status"));
			transfer.add(new TransferItem(wechselwirkungen, null, "wechselwirkungen"));
			transfer.add(new TransferEmptyDate(Durchfuehrung_Beginn, null, "Durchfuehrung_Begin"));
			transfer.add(new TransferEmptyDate(Durchfuehrung_Ende, null, "Durchfuehrung_Ende"));
			transfer.add(new TransferItem(Durchfuehrung_durch, null, "Durchfuehrung_Durch"));
			transfer.add(new TransferItem(AusschoepfungInhaltlich, null, "ausschoepfung_inhaltlich"));
			transfer.add(new TransferItem(AusschoepfungZeitlich, null, "ausschoepfung_zeitlich"));
			transfer.add(new TransferEmptySingle(einfuehrungskosten, null, "Einfuehrungskosten"));
			transfer.add(new TransferEmptySingle(angefalleneKosten, null, "Angefallenekosten"));
			transfer.add(new TransferEmptyDate(Freigegeben_am, null, "Freigegeben_am"));
			transfer.add(new TransferItem(Freigegeben_durch, null, "Freigegeben_durch"));
			DisableDemo(this);
			// Re-enabled right after DisableDemo, which is passed the whole control including the
			// tab strip.
			CTab.Enabled = true;
			ButtonDelete.BackColor = BaseColors.LighterBackground;
			ButtonNew.BackColor = BaseColors.LighterBackground;
			ResourceCulture.Handle(this);
		}

		/// <summary>
		/// Also fires when DataToForm fills the box; lastsel already points to the newly loaded
		/// measure then, so the write gives it back its own text.
		/// </summary>
		private void Bezeichnung_TextChanged(object sender, EventArgs e)
		{
			if (lastsel >= 0)
			{
				massnahmen[lastsel]._bezeichnung = Bezeichnung.Text;
				ListBoxMassnahmen.Items[lastsel] = massnahmen[lastsel].bezeichnung;
			}
		}
		/// <summary>
		/// With three measures, deleting index 2 leaves count 2, so 2 &gt; 1 and index 1 is
		/// selected; deleting index 0 selects index 0, now the former second measure. Deleting the
		/// only measure adds a blank one. lastsel is set to -1 before each selection so the form is
		/// not written into the measure that moved into that index, and the new selection is always
		/// loaded.
		/// </summary>
		private void ButtonDelete_Click(object sender, EventArgs e)
		{
			int index = ListBoxMassnahmen.SelectedIndex;
			if (index >= 0)
			{
				massnahmen.RemoveAt(index);
				ListBoxMassnahmen.Items.RemoveAt(index);
				if (index > checked(massnahmen.count - 1))
				{
					index--;
					if (index < 0)
					{
						massnahmen.Add(new Massnahme());
						ListBoxMassnahmen.Items.Add(massnahmen[checked(massnahmen.count - 1)].bezeichnung);
						lastsel = -1;
						ListBoxMassnahmen.SelectedIndex = 0;
					}
					else
					{
						lastsel = -1;
						ListBoxMassnahmen.SelectedIndex = index;
					}
				}
				else
				{
					lastsel = -1;
					ListBoxMassnahmen.SelectedIndex = index;
				}
			}
		}

		/// <summary>
		/// Selecting the new entry makes the selection handler save the form into the previous
		/// measure, then load the blank one.
		/// </summary>
		private void ButtonNew_Click(object sender, EventArgs e)
		{
			massnahmen.Add(new Massnahme());
			ListBoxMassnahmen.Items.Add(massnahmen[checked(massnahmen.count - 1)].bezeichnung);
			ListBoxMassnahmen.SelectedIndex = checked(massnahmen.count - 1);
		}

		/// <summary>
		/// read true copies form to measure, false copies measure to form; a negative index does
		/// nothing.
		/// </summary>
		protected void exchange(bool read, int index)
		{
			if (transfer != null & index >= 0)
			{
				transfer.SetContainer(massnahmen[index]);
				if (read)
				{
					transfer.FormToData();
				}
				else
				{
					transfer.DataToForm();
				}
			}
		}

		public void fromform()
		{
			if (lastsel >= 0)
			{
				exchange(true, lastsel);
			}
		}

		/// <summary>
		/// Reacts only to a real selection different from lastsel, so the -1 after Clear neither
		/// saves nor reloads.
		/// </summary>
		private void ListBoxMassnahmen_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (ListBoxMassnahmen.SelectedIndex >= 0 & lastsel != ListBoxMassnahmen.SelectedIndex)
			{
				if (lastsel >= 0)
				{
					exchange(true, lastsel);
				}
				// Updated before loading so that Bezeichnung_TextChanged, fired during the load,
				// targets the new measure.
				lastsel = ListBoxMassnahmen.SelectedIndex;
				if (lastsel >= 0)
				{
					exchange(false, lastsel);
				}
			}
		}

		private void Name_Leave(object sender, EventArgs e)
		{
			// sender is one of the two person combo boxes; nothing happens before SetMitarbeiter.
			mitarbeiter?.add(((Control)sender).Text);
		}

		/// <summary>
		/// Handler for Mitarbeiter.AddName; adding to both boxes keeps their lists alike.
		/// </summary>
		private void OnAddName(string name)
		{
			Durchfuehrung_durch.Items.Add(name);
			Freigegeben_durch.Items.Add(name);
		}

		public void OnCultureChanged()
		{
			ILocalizeString translator = Evdavik.Services._CentralServices.Translator(Central.Instance);
			GroupBox1.Text = translator["SPos.MN.Wechselwirkungen"];
			Label3.Text = translator["SPos.MN.Bezeichnung"];
			Label4.Text = translator["SPos.MN.Zielsetzung"];
			GroupBox3.Text = translator["SPos.Art"];
			Art2.Text = translator["SPos.OhneProjekt"];
			Art1.Text = translator["SPos.MitProjekt"];
			GroupBox4.Text = translator["SPos.Status"];
			Status4.Text = translator["SPos.Status4"];
			Status3.Text = translator["SPos.Status3"];
			Status2.Text = translator["SPos.Status2"];
			Status1.Text = translator["SPos.Status1"];
			GroupBox6.Text = translator["SPos.MN.Durchfuehrung"];
			Label6.Text = translator["SPos.MN.Ende"];
			Label5.Text = translator["SPos.MN.Beginn"];
			Label1.Text = translator["SPos.MN.durch"];
			GroupBox7.Text = translator["SPos.MN.Einfuehrung"];
			GroupBox8.Text = translator["SPos.MN.Freigegeben"];
			Label7.Text = translator["SPos.MN.am"];
			// Label1 and Label8 share the same key.
			Label8.Text = translator["SPos.MN.durch"];
			ButtonNew.Text = translator["SPos.MN.NeueMassnahme"];
			GroupBox2.Text = translator["SPos.MN.BisherigeKosten"];
			Ausschöpfung.Text = translator["SPos.MN.Ausschoepfung"];
			Label9.Text = translator["SPos.MN.inhaltlich"];
			Label10.Text = translator["SPos.MN.zeitlich"];
		}

		/// <summary>
		/// Both combos are refilled from NameList, and the AddName subscription adds later names to
		/// both.
		/// </summary>
		public void SetMitarbeiter(Mitarbeiter m)
		{
			mitarbeiter = m;
			Durchfuehrung_durch.Items.Clear();
			Freigegeben_durch.Items.Clear();
			Durchfuehrung_durch.Items.AddRange(mitarbeiter.NameList);
			Freigegeben_durch.Items.AddRange(mitarbeiter.NameList);
			mitarbeiter.AddName += OnAddName;
		}

		public void ToForm(INumberConvertible<double> waehrung, Massnahmen massnahmen, StrategieDimension str)
		{
			this.massnahmen = massnahmen;
			CTab.Data = str;
			int prevsel = lastsel;
			lastsel = -1;
			ListBoxMassnahmen.Items.Clear();
			// Guarantees that index 0 exists for the selection below.
			if (massnahmen.count == 0)
			{
				massnahmen.Add(new Massnahme());
			}
			int last = checked(massnahmen.count - 1);
			for (int i = 0; i <= last; i = checked(i + 1))
			{
				ListBoxMassnahmen.Items.Add(massnahmen[i].bezeichnung);
			}
			// The index shown before this call is selected again when it exists in the new
			// collection; the measure is always reloaded because lastsel was reset.
			if (prevsel >= 0 && prevsel < massnahmen.count)
			{
				ListBoxMassnahmen.SelectedIndex = prevsel;
			}
			else
			{
				ListBoxMassnahmen.SelectedIndex = 0;
			}
			// The same unit text labels both cost fields.
			waehrung1.Text = waehrung.unit();
			waehrung2.Text = waehrung.unit();
			// The two cost items registered in the constructor are found by reference name,
			// ignoring case, cast to TransferDouble and given waehrung as formatstring.
			IEnumerable<TransferItem> TransferItems = transfer.TransferItems;
			Func<TransferItem, bool> func = 
				(TransferItem x) => string.Equals(x.Reference, "Einfuehrungskosten", StringComparison.OrdinalIgnoreCase);
			(TransferItems.FirstOrDefault(func) as TransferDouble).formatstring = waehrung;
			IEnumerable<TransferItem> TransferItems2 = transfer.TransferItems;
			Func<TransferItem, bool> func2 = 
				(TransferItem x) => string.Equals(x.Reference, "Angefallenekosten", StringComparison.OrdinalIgnoreCase);
			(TransferItems2.FirstOrDefault(func2) as TransferDouble).formatstring = waehrung;
		}
	}
}
