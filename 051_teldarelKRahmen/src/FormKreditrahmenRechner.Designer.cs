using teldarel.data;
using Microsoft.VisualBasic.CompilerServices;
using Evdavik;
using Evdavik.Basics;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
using Evdavik.TransferItems;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace teldarel.KRahmen
{
	public class FormKreditrahmenRechner : BaseControl, ICultureChanged
	{
		public FormKreditrahmenRechner()
		{
			InitializeComponent();
			this.DisableDemo();
			this.mobileSA.Enabled = true;
			this.LmobileSA.Enabled = true;
			this.BoxSicherheit.Enabled = true;
			this.UseSicherheit.Enabled = true;

			ResourceCulture.Handle(this);
		}

		public void OnCultureChanged()
		{
			var service = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);

			this.BoxSicherheit.Text = service["KR.Sicherheit"];
			this.BoxVerschuldung.Text = service["KR.Verschuldung"];
			this.Faktor1.Text = service["KR.Faktor"];
			this.Faktor2.Text = service["KR.Faktor"];
			this.UseSicherheit.Text = service["KR.Button"];
			this.UseVerschuldung.Text = service["KR.Button"];
			this.LMaxKR1.Text = service["KR.Kreditrahmen.max"];
			this.LMaxKR2.Text = service["KR.Kreditrahmen.max"];

			this.LEBIT.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("EBIT");
			this.LFCF.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("freecashflow");
			this.LJahresueberschuss.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("Jahresueberschuss");
			this.LmobileSA.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("mobileSA");
			this.LimmobileSA.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("immobileSA");
			this.LandereAnlagen.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("andereAnlagen");
			this.LgeleisteteAnzahlungenSA.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("geleisteteAnzahlungenSA");
			this.LForderungen.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("forderungen");
			this.LVorratsvermoegen.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("vorratsvermoegen");
			this.LWertpapiereUV.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("wertpapiereUV");
			this.LliquideMittel.Text = Evdavik.Aggr.CulturePositionLabel.GetLabel("liquideMittel");
		}

		public INumberFormat<double> formatstring
		{
			get
			{
				return this.m_formatstring;
			}
			set
			{
				this.m_formatstring = value;
				this.UpdateSum();
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool UseButtonsVisible
		{
			get
			{
				return this.UseVerschuldung.Visible;
			}
			set
			{
				this.UseVerschuldung.Visible = value;
				this.UseSicherheit.Visible = value;
			}
		}

		/// <summary>The factor a box shows in percent (300 for 300 %), as the fraction the model holds (3).</summary>
		private static double Fraction(DoubleBox box)
		{
			box.GetPercentValue(out double fraction);
			return fraction;
		}

		private Kreditrahmen InnerKreditrahmen
		{
			get
			{
				return new Kreditrahmen() {
                    mobileSA = Fraction(this.mobileSA),
					immobileSA = Fraction(this.immobileSA),
					andereAnlagen = Fraction(this.andereAnlagen),
					geleisteteAnzahlungenSA = Fraction(this.geleisteteAnzahlungenSA),
					forderungen = Fraction(this.Forderungen),
					vorratsvermoegen = Fraction(this.vorratsvermoegen),
					wertpapiereuv = Fraction(this.WertpapiereUV),
					liquidemittel = Fraction(this.liquideMittel),
					EBIT = Fraction(this.EBIT),
					FCF = Fraction(this.FCF),
					gewinn = Fraction(this.Gewinn)
				};
			}
		}

		private double Sicherheit
		{
			get
			{
				return this.InnerKreditrahmen.Sicherheit(this.planung);
			}
		}

		private double Verschuldung
		{
			get
			{
				return this.InnerKreditrahmen.Verschuldung(this.planung);
			}
		}

		private void Sicherheit_TextChanged(object sender, EventArgs e)
		{
			if (this.planung != null)
			{
				this.MaxKreditrahmen1.Text = this.formatstring.Format(this.Sicherheit, false);
			}
		}

		private void Verschuldung_TextChanged(object sender, EventArgs e)
		{
			if (this.planung != null)
			{
				this.MaxKreditrahmen2.Text = this.formatstring.Format(this.Verschuldung, false);
			}
		}

		public event UseValueEventHandler UseValue;
		public delegate void UseValueEventHandler(double value);

		private void UseSicherheit_Click(object sender, EventArgs e)
		{
			if (this.planung != null)
			{
				UseValue?.Invoke(this.Sicherheit);
			}
		}

		private void UseVerschuldung_Click(object sender, EventArgs e)
		{
			if (this.planung != null)
			{
				UseValue?.Invoke(this.Verschuldung);
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Jahresabschluss planung
		{
			get
			{
				return this.m_pl;
			}
			set
			{
				this.m_pl = value;
				if (this.m_pl != null)
				{
					this.VEBIT.Text = this.m_formatstring.Format(this.m_pl["EBIT"], false);
					this.VFCF.Text = this.m_formatstring.Format(this.m_pl["freecashflow"], false);
					this.VJahresueberschuss.Text = this.m_formatstring.Format(this.m_pl["Jahresueberschuss"], false);
					this.VmobileSA.Text = this.m_formatstring.Format(this.m_pl["mobileSA"], false);
					this.VimmobileSA.Text = this.m_formatstring.Format(this.m_pl["immobileSA"], false);
					this.VandereAnlagen.Text = this.m_formatstring.Format(this.m_pl["andereAnlagen"], false);
					this.VgeleisteteAnzahlungenSA.Text = this.m_formatstring.Format(this.m_pl["geleisteteAnzahlungenSA"], false);
					this.VForderungen.Text = this.m_formatstring.Format(this.m_pl["forderungen"], false);
					this.Vvorratsvermoegen.Text = this.m_formatstring.Format(this.m_pl["vorratsvermoegen"], false);
					this.VWertpapiereUV.Text = this.m_formatstring.Format(this.m_pl["wertpapiereUV"], false);
					this.VliquideMittel.Text = this.m_formatstring.Format(this.m_pl["liquideMittel"], false);
					this.UpdateSum();
				}
			}
		}

		private void UpdateSum()
		{
			if (this.planung != null)
			{
				this.MaxKreditrahmen1.Text = this.m_formatstring.Format(this.Sicherheit, false);
				this.MaxKreditrahmen2.Text = this.m_formatstring.Format(this.Verschuldung, false);
			}
		}

		public Transferer CreateTransferer(Kreditrahmen kr)
		{
			Transferer tr = new Transferer(this);

			tr.add(new TransferPercent(this.EBIT, kr, "EBIT", null, false, null, null));
			tr.add(new TransferPercent(this.FCF, kr, "FCF", null, false, null, null));
			tr.add(new TransferPercent(this.Gewinn, kr, "gewinn", null, false, null, null));
			tr.add(new TransferPercent(this.mobileSA, kr, "mobileSA", null, false, null, null));
			tr.add(new TransferPercent(this.immobileSA, kr, "immobileSA", null, false, null, null));
			tr.add(new TransferPercent(this.andereAnlagen, kr, "andereAnlagen", null, false, null, null));
			tr.add(new TransferPercent(this.geleisteteAnzahlungenSA, kr, "geleisteteAnzahlungenSA", null, false, null, null));
			tr.add(new TransferPercent(this.Forderungen, kr, "forderungen", null, false, null, null));
			tr.add(new TransferPercent(this.vorratsvermoegen, kr, "vorratsvermoegen", null, false, null, null));
			tr.add(new TransferPercent(this.WertpapiereUV, kr, "wertpapiereuv", null, false, null, null));
			tr.add(new TransferPercent(this.liquideMittel, kr, "liquidemittel", null, false, null, null));

			return tr;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.BoxSicherheit = new GroupBox();
			this.Label5 = new Label();
			this.Label6 = new Label();
			this.Label7 = new Label();
			this.Label8 = new Label();
			this.Label4 = new Label();
			this.Label3 = new Label();
			this.Label2 = new Label();
			this.Label1 = new Label();
			this.MaxKreditrahmen1 = new Label();
			this.LMaxKR1 = new Label();
			this.Faktor1 = new Label();
			this.UseSicherheit = new Button();
			this.VliquideMittel = new Label();
			this.liquideMittel = new PercentBox();
			this.LliquideMittel = new Label();
			this.VWertpapiereUV = new Label();
			this.WertpapiereUV = new PercentBox();
			this.LWertpapiereUV = new Label();
			this.Vvorratsvermoegen = new Label();
			this.vorratsvermoegen = new PercentBox();
			this.LVorratsvermoegen = new Label();
			this.VForderungen = new Label();
			this.Forderungen = new PercentBox();
			this.LForderungen = new Label();
			this.VgeleisteteAnzahlungenSA = new Label();
			this.geleisteteAnzahlungenSA = new PercentBox();
			this.LgeleisteteAnzahlungenSA = new Label();
			this.VandereAnlagen = new Label();
			this.andereAnlagen = new PercentBox();
			this.LandereAnlagen = new Label();
			this.VimmobileSA = new Label();
			this.immobileSA = new PercentBox();
			this.LimmobileSA = new Label();
			this.VmobileSA = new Label();
			this.mobileSA = new PercentBox();
			this.LmobileSA = new Label();
			this.BoxVerschuldung = new GroupBox();
			this.Label10 = new Label();
			this.Label11 = new Label();
			this.Label12 = new Label();
			this.MaxKreditrahmen2 = new Label();
			this.LMaxKR2 = new Label();
			this.Faktor2 = new Label();
			this.UseVerschuldung = new Button();
			this.VJahresueberschuss = new Label();
			this.Gewinn = new PercentBox();
			this.LJahresueberschuss = new Label();
			this.VFCF = new Label();
			this.FCF = new PercentBox();
			this.LFCF = new Label();
			this.VEBIT = new Label();
			this.EBIT = new PercentBox();
			this.LEBIT = new Label();
			this.BoxSicherheit.SuspendLayout();
			this.BoxVerschuldung.SuspendLayout();
			this.SuspendLayout();
			//
			//BoxSicherheit
			//
			this.BoxSicherheit.BackColor = Color.Transparent;
			this.BoxSicherheit.Controls.Add(this.Label5);
			this.BoxSicherheit.Controls.Add(this.Label6);
			this.BoxSicherheit.Controls.Add(this.Label7);
			this.BoxSicherheit.Controls.Add(this.Label8);
			this.BoxSicherheit.Controls.Add(this.Label4);
			this.BoxSicherheit.Controls.Add(this.Label3);
			this.BoxSicherheit.Controls.Add(this.Label2);
			this.BoxSicherheit.Controls.Add(this.Label1);
			this.BoxSicherheit.Controls.Add(this.MaxKreditrahmen1);
			this.BoxSicherheit.Controls.Add(this.LMaxKR1);
			this.BoxSicherheit.Controls.Add(this.Faktor1);
			this.BoxSicherheit.Controls.Add(this.UseSicherheit);
			this.BoxSicherheit.Controls.Add(this.VliquideMittel);
			this.BoxSicherheit.Controls.Add(this.liquideMittel);
			this.BoxSicherheit.Controls.Add(this.LliquideMittel);
			this.BoxSicherheit.Controls.Add(this.VWertpapiereUV);
			this.BoxSicherheit.Controls.Add(this.WertpapiereUV);
			this.BoxSicherheit.Controls.Add(this.LWertpapiereUV);
			this.BoxSicherheit.Controls.Add(this.Vvorratsvermoegen);
			this.BoxSicherheit.Controls.Add(this.vorratsvermoegen);
			this.BoxSicherheit.Controls.Add(this.LVorratsvermoegen);
			this.BoxSicherheit.Controls.Add(this.VForderungen);
			this.BoxSicherheit.Controls.Add(this.Forderungen);
			this.BoxSicherheit.Controls.Add(this.LForderungen);
			this.BoxSicherheit.Controls.Add(this.VgeleisteteAnzahlungenSA);
			this.BoxSicherheit.Controls.Add(this.geleisteteAnzahlungenSA);
			this.BoxSicherheit.Controls.Add(this.LgeleisteteAnzahlungenSA);
			this.BoxSicherheit.Controls.Add(this.VandereAnlagen);
			this.BoxSicherheit.Controls.Add(this.andereAnlagen);
			this.BoxSicherheit.Controls.Add(this.LandereAnlagen);
			this.BoxSicherheit.Controls.Add(this.VimmobileSA);
			this.BoxSicherheit.Controls.Add(this.immobileSA);
			this.BoxSicherheit.Controls.Add(this.LimmobileSA);
			this.BoxSicherheit.Controls.Add(this.VmobileSA);
			this.BoxSicherheit.Controls.Add(this.mobileSA);
			this.BoxSicherheit.Controls.Add(this.LmobileSA);
			this.BoxSicherheit.Location = new Point(6, 6);
			this.BoxSicherheit.Name = "BoxSicherheit";
			this.BoxSicherheit.Size = new Size(330, 306);
			this.BoxSicherheit.TabIndex = 0;
			this.BoxSicherheit.TabStop = false;
			this.BoxSicherheit.Text = "gemäß Sicherheit";
			//
			//Label5
			//
			this.Label5.Location = new Point(308, 222);
			this.Label5.Name = "Label5";
			this.Label5.Size = new Size(12, 12);
			this.Label5.TabIndex = 44;
			this.Label5.Text = "%";
			//
			//Label6
			//
			this.Label6.Location = new Point(308, 198);
			this.Label6.Name = "Label6";
			this.Label6.Size = new Size(12, 12);
			this.Label6.TabIndex = 43;
			this.Label6.Text = "%";
			//
			//Label7
			//
			this.Label7.Location = new Point(308, 170);
			this.Label7.Name = "Label7";
			this.Label7.Size = new Size(12, 12);
			this.Label7.TabIndex = 42;
			this.Label7.Text = "%";
			//
			//Label8
			//
			this.Label8.Location = new Point(308, 144);
			this.Label8.Name = "Label8";
			this.Label8.Size = new Size(12, 12);
			this.Label8.TabIndex = 41;
			this.Label8.Text = "%";
			//
			//Label4
			//
			this.Label4.Location = new Point(308, 118);
			this.Label4.Name = "Label4";
			this.Label4.Size = new Size(12, 12);
			this.Label4.TabIndex = 40;
			this.Label4.Text = "%";
			//
			//Label3
			//
			this.Label3.Location = new Point(308, 92);
			this.Label3.Name = "Label3";
			this.Label3.Size = new Size(12, 12);
			this.Label3.TabIndex = 39;
			this.Label3.Text = "%";
			//
			//Label2
			//
			this.Label2.Location = new Point(308, 66);
			this.Label2.Name = "Label2";
			this.Label2.Size = new Size(12, 12);
			this.Label2.TabIndex = 38;
			this.Label2.Text = "%";
			//
			//Label1
			//
			this.Label1.Location = new Point(308, 40);
			this.Label1.Name = "Label1";
			this.Label1.Size = new Size(12, 12);
			this.Label1.TabIndex = 37;
			this.Label1.Text = "%";
			//
			//MaxKreditrahmen1
			//
			this.MaxKreditrahmen1.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, Conversions.ToByte("0"));
			this.MaxKreditrahmen1.Location = new Point(158, 244);
			this.MaxKreditrahmen1.Name = "MaxKreditrahmen1";
			this.MaxKreditrahmen1.Size = new Size(148, 23);
			this.MaxKreditrahmen1.TabIndex = 36;
			this.MaxKreditrahmen1.TextAlign = ContentAlignment.MiddleRight;
			//
			//LMaxKR1
			//
			this.LMaxKR1.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, Conversions.ToByte("0"));
			this.LMaxKR1.Location = new Point(12, 240);
			this.LMaxKR1.Name = "LMaxKR1";
			this.LMaxKR1.Size = new Size(152, 26);
			this.LMaxKR1.TabIndex = 28;
			this.LMaxKR1.Text = "Maximaler Kreditrahmen";
			this.LMaxKR1.TextAlign = ContentAlignment.MiddleLeft;
			//
			//Faktor1
			//
			this.Faktor1.Location = new Point(256, 14);
			this.Faktor1.Name = "Faktor1";
			this.Faktor1.Size = new Size(50, 16);
			this.Faktor1.TabIndex = 27;
			this.Faktor1.Text = "Faktor";
			this.Faktor1.TextAlign = ContentAlignment.MiddleCenter;
			//
			//UseSicherheit
			//
			this.UseSicherheit.Location = new Point(244, 274);
			this.UseSicherheit.Name = "UseSicherheit";
			this.UseSicherheit.Size = new Size(75, 23);
			this.UseSicherheit.TabIndex = 8;
			this.UseSicherheit.Text = "Verwenden";
			this.UseSicherheit.Click += new EventHandler(this.UseSicherheit_Click);
			//
			//VliquideMittel
			//
			this.VliquideMittel.Location = new Point(156, 218);
			this.VliquideMittel.Name = "VliquideMittel";
			this.VliquideMittel.Size = new Size(88, 18);
			this.VliquideMittel.TabIndex = 23;
			this.VliquideMittel.TextAlign = ContentAlignment.MiddleRight;
			//
			//liquideMittel
			//
			this.liquideMittel.AllowNull = false;
			this.liquideMittel.AutoErrorProvider = false;
			this.liquideMittel.ErrorProvider = null;
			this.liquideMittel.Location = new Point(252, 218);
			this.liquideMittel.Margin = new Padding(3, 1, 3, 1);
			this.liquideMittel.MaxExclusive = false;
			this.liquideMittel.MaxValue = double.MaxValue;
			this.liquideMittel.MinExclusive = false;
			this.liquideMittel.MinValue = double.MinValue;
			this.liquideMittel.Name = "liquideMittel";
			this.liquideMittel.Size = new Size(56, 20);
			this.liquideMittel.TabIndex = 7;
			this.liquideMittel.TextAlign = HorizontalAlignment.Right;
			this.liquideMittel.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LliquideMittel
			//
			this.LliquideMittel.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LliquideMittel.Location = new Point(12, 214);
			this.LliquideMittel.Name = "LliquideMittel";
			this.LliquideMittel.Size = new Size(152, 26);
			this.LliquideMittel.TabIndex = 21;
			this.LliquideMittel.Text = "liquideMittel";
			this.LliquideMittel.TextAlign = ContentAlignment.MiddleLeft;
			//
			//VWertpapiereUV
			//
			this.VWertpapiereUV.Location = new Point(156, 192);
			this.VWertpapiereUV.Name = "VWertpapiereUV";
			this.VWertpapiereUV.Size = new Size(88, 18);
			this.VWertpapiereUV.TabIndex = 20;
			this.VWertpapiereUV.TextAlign = ContentAlignment.MiddleRight;
			//
			//WertpapiereUV
			//
			this.WertpapiereUV.AllowNull = false;
			this.WertpapiereUV.AutoErrorProvider = false;
			this.WertpapiereUV.ErrorProvider = null;
			this.WertpapiereUV.Location = new Point(252, 192);
			this.WertpapiereUV.Margin = new Padding(3, 1, 3, 1);
			this.WertpapiereUV.MaxExclusive = false;
			this.WertpapiereUV.MaxValue = double.MaxValue;
			this.WertpapiereUV.MinExclusive = false;
			this.WertpapiereUV.MinValue = double.MinValue;
			this.WertpapiereUV.Name = "WertpapiereUV";
			this.WertpapiereUV.Size = new Size(56, 20);
			this.WertpapiereUV.TabIndex = 6;
			this.WertpapiereUV.TextAlign = HorizontalAlignment.Right;
			this.WertpapiereUV.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LWertpapiereUV
			//
			this.LWertpapiereUV.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LWertpapiereUV.Location = new Point(12, 188);
			this.LWertpapiereUV.Name = "LWertpapiereUV";
			this.LWertpapiereUV.Size = new Size(152, 26);
			this.LWertpapiereUV.TabIndex = 18;
			this.LWertpapiereUV.Text = "Wertpapiere des UV";
			this.LWertpapiereUV.TextAlign = ContentAlignment.MiddleLeft;
			//
			//Vvorratsvermoegen
			//
			this.Vvorratsvermoegen.Location = new Point(156, 166);
			this.Vvorratsvermoegen.Name = "Vvorratsvermoegen";
			this.Vvorratsvermoegen.Size = new Size(88, 18);
			this.Vvorratsvermoegen.TabIndex = 17;
			this.Vvorratsvermoegen.TextAlign = ContentAlignment.MiddleRight;
			//
			//vorratsvermoegen
			//
			this.vorratsvermoegen.AllowNull = false;
			this.vorratsvermoegen.AutoErrorProvider = false;
			this.vorratsvermoegen.ErrorProvider = null;
			this.vorratsvermoegen.Location = new Point(252, 166);
			this.vorratsvermoegen.Margin = new Padding(3, 1, 3, 1);
			this.vorratsvermoegen.MaxExclusive = false;
			this.vorratsvermoegen.MaxValue = double.MaxValue;
			this.vorratsvermoegen.MinExclusive = false;
			this.vorratsvermoegen.MinValue = double.MinValue;
			this.vorratsvermoegen.Name = "vorratsvermoegen";
			this.vorratsvermoegen.Size = new Size(56, 20);
			this.vorratsvermoegen.TabIndex = 5;
			this.vorratsvermoegen.TextAlign = HorizontalAlignment.Right;
			this.vorratsvermoegen.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LVorratsvermoegen
			//
			this.LVorratsvermoegen.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LVorratsvermoegen.Location = new Point(12, 162);
			this.LVorratsvermoegen.Name = "LVorratsvermoegen";
			this.LVorratsvermoegen.Size = new Size(152, 26);
			this.LVorratsvermoegen.TabIndex = 15;
			this.LVorratsvermoegen.Text = "Vorräte";
			this.LVorratsvermoegen.TextAlign = ContentAlignment.MiddleLeft;
			//
			//VForderungen
			//
			this.VForderungen.Location = new Point(156, 140);
			this.VForderungen.Name = "VForderungen";
			this.VForderungen.Size = new Size(88, 18);
			this.VForderungen.TabIndex = 14;
			this.VForderungen.TextAlign = ContentAlignment.MiddleRight;
			//
			//Forderungen
			//
			this.Forderungen.AllowNull = false;
			this.Forderungen.AutoErrorProvider = false;
			this.Forderungen.ErrorProvider = null;
			this.Forderungen.Location = new Point(252, 140);
			this.Forderungen.Margin = new Padding(3, 1, 3, 1);
			this.Forderungen.MaxExclusive = false;
			this.Forderungen.MaxValue = double.MaxValue;
			this.Forderungen.MinExclusive = false;
			this.Forderungen.MinValue = double.MinValue;
			this.Forderungen.Name = "Forderungen";
			this.Forderungen.Size = new Size(56, 20);
			this.Forderungen.TabIndex = 4;
			this.Forderungen.TextAlign = HorizontalAlignment.Right;
			this.Forderungen.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LForderungen
			//
			this.LForderungen.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LForderungen.Location = new Point(12, 136);
			this.LForderungen.Name = "LForderungen";
			this.LForderungen.Size = new Size(152, 26);
			this.LForderungen.TabIndex = 12;
			this.LForderungen.Text = "Forderungen";
			this.LForderungen.TextAlign = ContentAlignment.MiddleLeft;
			//
			//VgeleisteteAnzahlungenSA
			//
			this.VgeleisteteAnzahlungenSA.Location = new Point(156, 114);
			this.VgeleisteteAnzahlungenSA.Name = "VgeleisteteAnzahlungenSA";
			this.VgeleisteteAnzahlungenSA.Size = new Size(88, 18);
			this.VgeleisteteAnzahlungenSA.TabIndex = 11;
			this.VgeleisteteAnzahlungenSA.TextAlign = ContentAlignment.MiddleRight;
			//
			//geleisteteAnzahlungenSA
			//
			this.geleisteteAnzahlungenSA.AllowNull = false;
			this.geleisteteAnzahlungenSA.AutoErrorProvider = false;
			this.geleisteteAnzahlungenSA.ErrorProvider = null;
			this.geleisteteAnzahlungenSA.Location = new Point(252, 114);
			this.geleisteteAnzahlungenSA.Margin = new Padding(3, 1, 3, 1);
			this.geleisteteAnzahlungenSA.MaxExclusive = false;
			this.geleisteteAnzahlungenSA.MaxValue = double.MaxValue;
			this.geleisteteAnzahlungenSA.MinExclusive = false;
			this.geleisteteAnzahlungenSA.MinValue = double.MinValue;
			this.geleisteteAnzahlungenSA.Name = "geleisteteAnzahlungenSA";
			this.geleisteteAnzahlungenSA.Size = new Size(56, 20);
			this.geleisteteAnzahlungenSA.TabIndex = 3;
			this.geleisteteAnzahlungenSA.TextAlign = HorizontalAlignment.Right;
			this.geleisteteAnzahlungenSA.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LgeleisteteAnzahlungenSA
			//
			this.LgeleisteteAnzahlungenSA.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LgeleisteteAnzahlungenSA.Location = new Point(12, 110);
			this.LgeleisteteAnzahlungenSA.Name = "LgeleisteteAnzahlungenSA";
			this.LgeleisteteAnzahlungenSA.Size = new Size(152, 26);
			this.LgeleisteteAnzahlungenSA.TabIndex = 9;
			this.LgeleisteteAnzahlungenSA.Text = "Anzahlungen";
			this.LgeleisteteAnzahlungenSA.TextAlign = ContentAlignment.MiddleLeft;
			//
			//VandereAnlagen
			//
			this.VandereAnlagen.Location = new Point(156, 88);
			this.VandereAnlagen.Name = "VandereAnlagen";
			this.VandereAnlagen.Size = new Size(88, 18);
			this.VandereAnlagen.TabIndex = 8;
			this.VandereAnlagen.TextAlign = ContentAlignment.MiddleRight;
			//
			//andereAnlagen
			//
			this.andereAnlagen.AllowNull = false;
			this.andereAnlagen.AutoErrorProvider = false;
			this.andereAnlagen.ErrorProvider = null;
			this.andereAnlagen.Location = new Point(252, 88);
			this.andereAnlagen.Margin = new Padding(3, 1, 3, 1);
			this.andereAnlagen.MaxExclusive = false;
			this.andereAnlagen.MaxValue = double.MaxValue;
			this.andereAnlagen.MinExclusive = false;
			this.andereAnlagen.MinValue = double.MinValue;
			this.andereAnlagen.Name = "andereAnlagen";
			this.andereAnlagen.Size = new Size(56, 20);
			this.andereAnlagen.TabIndex = 2;
			this.andereAnlagen.TextAlign = HorizontalAlignment.Right;
			this.andereAnlagen.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LandereAnlagen
			//
			this.LandereAnlagen.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LandereAnlagen.Location = new Point(12, 84);
			this.LandereAnlagen.Name = "LandereAnlagen";
			this.LandereAnlagen.Size = new Size(152, 26);
			this.LandereAnlagen.TabIndex = 6;
			this.LandereAnlagen.Text = "andereAnlagen";
			this.LandereAnlagen.TextAlign = ContentAlignment.MiddleLeft;
			//
			//VimmobileSA
			//
			this.VimmobileSA.Location = new Point(156, 62);
			this.VimmobileSA.Name = "VimmobileSA";
			this.VimmobileSA.Size = new Size(88, 18);
			this.VimmobileSA.TabIndex = 5;
			this.VimmobileSA.TextAlign = ContentAlignment.MiddleRight;
			//
			//immobileSA
			//
			this.immobileSA.AllowNull = false;
			this.immobileSA.AutoErrorProvider = false;
			this.immobileSA.ErrorProvider = null;
			this.immobileSA.Location = new Point(252, 62);
			this.immobileSA.Margin = new Padding(3, 1, 3, 1);
			this.immobileSA.MaxExclusive = false;
			this.immobileSA.MaxValue = double.MaxValue;
			this.immobileSA.MinExclusive = false;
			this.immobileSA.MinValue = double.MinValue;
			this.immobileSA.Name = "immobileSA";
			this.immobileSA.Size = new Size(56, 20);
			this.immobileSA.TabIndex = 1;
			this.immobileSA.TextAlign = HorizontalAlignment.Right;
			this.immobileSA.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LimmobileSA
			//
			this.LimmobileSA.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LimmobileSA.Location = new Point(12, 58);
			this.LimmobileSA.Name = "LimmobileSA";
			this.LimmobileSA.Size = new Size(152, 26);
			this.LimmobileSA.TabIndex = 3;
			this.LimmobileSA.Text = "immobile";
			this.LimmobileSA.TextAlign = ContentAlignment.MiddleLeft;
			//
			//VmobileSA
			//
			this.VmobileSA.Location = new Point(156, 36);
			this.VmobileSA.Name = "VmobileSA";
			this.VmobileSA.Size = new Size(88, 18);
			this.VmobileSA.TabIndex = 2;
			this.VmobileSA.TextAlign = ContentAlignment.MiddleRight;
			//
			//mobileSA
			//
			this.mobileSA.AllowNull = false;
			this.mobileSA.AutoErrorProvider = false;
			this.mobileSA.ErrorProvider = null;
			this.mobileSA.Location = new Point(252, 36);
			this.mobileSA.Margin = new Padding(3, 1, 3, 1);
			this.mobileSA.MaxExclusive = false;
			this.mobileSA.MaxValue = double.MaxValue;
			this.mobileSA.MinExclusive = false;
			this.mobileSA.MinValue = double.MinValue;
			this.mobileSA.Name = "mobileSA";
			this.mobileSA.Size = new Size(56, 20);
			this.mobileSA.TabIndex = 0;
			this.mobileSA.TextAlign = HorizontalAlignment.Right;
			this.mobileSA.TextChanged += new EventHandler(this.Sicherheit_TextChanged);
			//
			//LmobileSA
			//
			this.LmobileSA.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LmobileSA.Location = new Point(12, 32);
			this.LmobileSA.Name = "LmobileSA";
			this.LmobileSA.Size = new Size(152, 26);
			this.LmobileSA.TabIndex = 0;
			this.LmobileSA.Text = "mobile";
			this.LmobileSA.TextAlign = ContentAlignment.MiddleLeft;
			//
			//BoxVerschuldung
			//
			this.BoxVerschuldung.BackColor = Color.Transparent;
			this.BoxVerschuldung.Controls.Add(this.Label10);
			this.BoxVerschuldung.Controls.Add(this.Label11);
			this.BoxVerschuldung.Controls.Add(this.Label12);
			this.BoxVerschuldung.Controls.Add(this.MaxKreditrahmen2);
			this.BoxVerschuldung.Controls.Add(this.LMaxKR2);
			this.BoxVerschuldung.Controls.Add(this.Faktor2);
			this.BoxVerschuldung.Controls.Add(this.UseVerschuldung);
			this.BoxVerschuldung.Controls.Add(this.VJahresueberschuss);
			this.BoxVerschuldung.Controls.Add(this.Gewinn);
			this.BoxVerschuldung.Controls.Add(this.LJahresueberschuss);
			this.BoxVerschuldung.Controls.Add(this.VFCF);
			this.BoxVerschuldung.Controls.Add(this.FCF);
			this.BoxVerschuldung.Controls.Add(this.LFCF);
			this.BoxVerschuldung.Controls.Add(this.VEBIT);
			this.BoxVerschuldung.Controls.Add(this.EBIT);
			this.BoxVerschuldung.Controls.Add(this.LEBIT);
			this.BoxVerschuldung.Location = new Point(344, 6);
			this.BoxVerschuldung.Name = "BoxVerschuldung";
			this.BoxVerschuldung.Size = new Size(340, 306);
			this.BoxVerschuldung.TabIndex = 1;
			this.BoxVerschuldung.TabStop = false;
			this.BoxVerschuldung.Text = "gemäß Verschuldungskapazität";
			//
			//Label10
			//
			this.Label10.Location = new Point(320, 92);
			this.Label10.Name = "Label10";
			this.Label10.Size = new Size(12, 12);
			this.Label10.TabIndex = 44;
			this.Label10.Text = "%";
			//
			//Label11
			//
			this.Label11.Location = new Point(320, 64);
			this.Label11.Name = "Label11";
			this.Label11.Size = new Size(12, 12);
			this.Label11.TabIndex = 43;
			this.Label11.Text = "%";
			//
			//Label12
			//
			this.Label12.Location = new Point(320, 40);
			this.Label12.Name = "Label12";
			this.Label12.Size = new Size(12, 12);
			this.Label12.TabIndex = 42;
			this.Label12.Text = "%";
			//
			//MaxKreditrahmen2
			//
			this.MaxKreditrahmen2.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, Conversions.ToByte("0"));
			this.MaxKreditrahmen2.Location = new Point(172, 240);
			this.MaxKreditrahmen2.Name = "MaxKreditrahmen2";
			this.MaxKreditrahmen2.Size = new Size(156, 23);
			this.MaxKreditrahmen2.TabIndex = 41;
			this.MaxKreditrahmen2.TextAlign = ContentAlignment.MiddleRight;
			//
			//LMaxKR2
			//
			this.LMaxKR2.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, Conversions.ToByte("0"));
			this.LMaxKR2.Location = new Point(12, 240);
			this.LMaxKR2.Name = "LMaxKR2";
			this.LMaxKR2.Size = new Size(152, 26);
			this.LMaxKR2.TabIndex = 36;
			this.LMaxKR2.Text = "Maximaler Kreditrahmen";
			this.LMaxKR2.TextAlign = ContentAlignment.MiddleLeft;
			//
			//Faktor2
			//
			this.Faktor2.Location = new Point(266, 14);
			this.Faktor2.Name = "Faktor2";
			this.Faktor2.Size = new Size(50, 18);
			this.Faktor2.TabIndex = 28;
			this.Faktor2.Text = "Faktor";
			this.Faktor2.TextAlign = ContentAlignment.MiddleCenter;
			//
			//UseVerschuldung
			//
			this.UseVerschuldung.Location = new Point(258, 274);
			this.UseVerschuldung.Name = "UseVerschuldung";
			this.UseVerschuldung.Size = new Size(75, 23);
			this.UseVerschuldung.TabIndex = 3;
			this.UseVerschuldung.Text = "Verwenden";
			this.UseVerschuldung.Click += new EventHandler(this.UseVerschuldung_Click);
			//
			//VJahresueberschuss
			//
			this.VJahresueberschuss.Location = new Point(172, 88);
			this.VJahresueberschuss.Name = "VJahresueberschuss";
			this.VJahresueberschuss.Size = new Size(88, 18);
			this.VJahresueberschuss.TabIndex = 8;
			this.VJahresueberschuss.TextAlign = ContentAlignment.MiddleRight;
			//
			//Gewinn
			//
			this.Gewinn.AllowNull = false;
			this.Gewinn.AutoErrorProvider = false;
			this.Gewinn.ErrorProvider = null;
			this.Gewinn.Location = new Point(264, 88);
			this.Gewinn.Margin = new Padding(3, 1, 3, 1);
			this.Gewinn.MaxExclusive = false;
			this.Gewinn.MaxValue = double.MaxValue;
			this.Gewinn.MinExclusive = false;
			this.Gewinn.MinValue = double.MinValue;
			this.Gewinn.Name = "Gewinn";
			this.Gewinn.Size = new Size(56, 20);
			this.Gewinn.TabIndex = 2;
			this.Gewinn.TextAlign = HorizontalAlignment.Right;
			this.Gewinn.TextChanged += new EventHandler(this.Verschuldung_TextChanged);
			//
			//LJahresueberschuss
			//
			this.LJahresueberschuss.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LJahresueberschuss.Location = new Point(12, 84);
			this.LJahresueberschuss.Name = "LJahresueberschuss";
			this.LJahresueberschuss.Size = new Size(120, 26);
			this.LJahresueberschuss.TabIndex = 6;
			this.LJahresueberschuss.Text = "Gewinn";
			//
			//VFCF
			//
			this.VFCF.Location = new Point(172, 62);
			this.VFCF.Name = "VFCF";
			this.VFCF.Size = new Size(88, 18);
			this.VFCF.TabIndex = 5;
			this.VFCF.TextAlign = ContentAlignment.MiddleRight;
			//
			//FCF
			//
			this.FCF.AllowNull = false;
			this.FCF.AutoErrorProvider = false;
			this.FCF.ErrorProvider = null;
			this.FCF.Location = new Point(264, 62);
			this.FCF.Margin = new Padding(3, 1, 3, 1);
			this.FCF.MaxExclusive = false;
			this.FCF.MaxValue = double.MaxValue;
			this.FCF.MinExclusive = false;
			this.FCF.MinValue = double.MinValue;
			this.FCF.Name = "FCF";
			this.FCF.Size = new Size(56, 20);
			this.FCF.TabIndex = 1;
			this.FCF.TextAlign = HorizontalAlignment.Right;
			this.FCF.TextChanged += new EventHandler(this.Verschuldung_TextChanged);
			//
			//LFCF
			//
			this.LFCF.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LFCF.Location = new Point(12, 58);
			this.LFCF.Name = "LFCF";
			this.LFCF.Size = new Size(154, 26);
			this.LFCF.TabIndex = 3;
			this.LFCF.Text = "FCF";
			//
			//VEBIT
			//
			this.VEBIT.Location = new Point(172, 36);
			this.VEBIT.Name = "VEBIT";
			this.VEBIT.Size = new Size(88, 18);
			this.VEBIT.TabIndex = 2;
			this.VEBIT.TextAlign = ContentAlignment.MiddleRight;
			//
			//EBIT
			//
			this.EBIT.AllowNull = false;
			this.EBIT.AutoErrorProvider = false;
			this.EBIT.ErrorProvider = null;
			this.EBIT.Location = new Point(264, 36);
			this.EBIT.Margin = new Padding(3, 1, 3, 1);
			this.EBIT.MaxExclusive = false;
			this.EBIT.MaxValue = double.MaxValue;
			this.EBIT.MinExclusive = false;
			this.EBIT.MinValue = double.MinValue;
			this.EBIT.Name = "EBIT";
			this.EBIT.Size = new Size(56, 20);
			this.EBIT.TabIndex = 0;
			this.EBIT.TextAlign = HorizontalAlignment.Right;
			this.EBIT.TextChanged += new EventHandler(this.Verschuldung_TextChanged);
			//
			//LEBIT
			//
			this.LEBIT.Anchor = AnchorStyles.Top | AnchorStyles.Left;
			this.LEBIT.Location = new Point(12, 32);
			this.LEBIT.Name = "LEBIT";
			this.LEBIT.Size = new Size(152, 26);
			this.LEBIT.TabIndex = 0;
			this.LEBIT.Text = "EBIT";
			//
			//FormKreditrahmenRechner
			//
			this.AutoScaleDimensions = new SizeF(6.0f, 13.0f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.AutoScroll = true;
			this.Controls.Add(this.BoxVerschuldung);
			this.Controls.Add(this.BoxSicherheit);
			this.Name = "FormKreditrahmenRechner";
			this.Size = new Size(692, 316);
			this.BoxSicherheit.ResumeLayout(false);
			this.BoxSicherheit.PerformLayout();
			this.BoxVerschuldung.ResumeLayout(false);
			this.BoxVerschuldung.PerformLayout();
			this.ResumeLayout(false);
		}

		internal Label Label1;
		internal Label Label10;
		internal Label Label11;
		internal Label Label12;
		internal Label Label2;
		internal Label Label3;
		internal Label Label4;
		internal Label Label5;
		internal Label Label6;
		internal Label Label7;
		internal Label Label8;
		internal Label LandereAnlagen;
		internal Label LEBIT;
		internal Label LFCF;
		internal Label LForderungen;
		internal Label LgeleisteteAnzahlungenSA;
		internal Label LimmobileSA;
		internal Label LJahresueberschuss;
		internal Label LliquideMittel;
		internal Label LMaxKR1;
		internal Label LMaxKR2;
		internal Label LmobileSA;
		internal Label LVorratsvermoegen;
		internal Label LWertpapiereUV;
		internal Label MaxKreditrahmen1;
		internal Label MaxKreditrahmen2;
		internal Label Vvorratsvermoegen;
		internal Label VWertpapiereUV;
		internal Label VandereAnlagen;
		internal Label VEBIT;
		internal Label VFCF;
		internal Label VForderungen;
		internal Label VgeleisteteAnzahlungenSA;
		internal Label VimmobileSA;
		internal Label VJahresueberschuss;
		internal Label VliquideMittel;
		internal Label VmobileSA;
		internal GroupBox BoxSicherheit;
		internal GroupBox BoxVerschuldung;
		internal PercentBox andereAnlagen;
		internal PercentBox EBIT;
		internal Label Faktor1;
		internal Label Faktor2;
		internal PercentBox FCF;
		internal PercentBox Forderungen;
		internal PercentBox geleisteteAnzahlungenSA;
		internal PercentBox Gewinn;
		internal PercentBox immobileSA;
		internal PercentBox liquideMittel;
		internal PercentBox mobileSA;
		internal Button UseSicherheit;
		internal Button UseVerschuldung;
		internal PercentBox vorratsvermoegen;
		internal PercentBox WertpapiereUV;
		private Jahresabschluss m_pl;
		private INumberFormat<double> m_formatstring;
		private IContainer components;
	}
}
