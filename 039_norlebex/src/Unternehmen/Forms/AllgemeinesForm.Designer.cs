using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.BaseCtrl;
using Evdavik.Controls;
using Evdavik.TransferItems;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Unternehmen.Forms
{
public partial class Allgemeines 
{
  public Allgemeines()
  {
    InitializeComponent();
  }
  //Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  protected override void Dispose(bool disposing)
  {
    if(disposing && components != null)
      components.Dispose();
    base.Dispose(disposing);
  }

  //Für Windows Form-Designer erforderlich
  private System.ComponentModel.IContainer components;
  internal Label Label1;
  internal TextCurrencyEdit tbFirma;
  internal Label Label2;
  internal TextCurrencyEdit tbStrasse;
  internal Label Label18;
  internal TextCurrencyEdit tbPLZ;
  internal Label Label17;
  internal TextCurrencyEdit tbOrt;
  internal Label Label13;
  internal TextCurrencyEdit tbHomepage;
  internal Label Label12;
  internal TextCurrencyEdit tbEMail;
  internal Label Label8;
  internal TextCurrencyEdit tbTelefon;
  internal Label Label9;
  internal TextCurrencyEdit tbFax;
  internal GroupBox GroupBox9;
  internal LabeledTextBox Bemerkung;
  internal ComboBox Branche;
  internal Label lbBranche;
  internal Label Label4;
  internal Label Label3;
  private DropDownCombo _Groesse;
  internal DropDownCombo Groesse
  {
    [System.Diagnostics.DebuggerNonUserCode()]
    get
    {
      return _Groesse;
    }
    [System.Diagnostics.DebuggerNonUserCode()]
    set
    {
      _Groesse = value;
    }
  }

  internal Label lblVerbandskategorie;
  internal GroupBox gbWaehrung;
  internal NumericUpDown digits;
  internal Label Label5;
  internal NumericUpDown exponent;
  internal TextCurrencyEdit tbWaehrung;
  internal Label Label11;
  internal TextCurrencyEdit tbExponentText;
  internal HeadedTable HeadedTable1;
  internal TableTools TableTools1;
  internal LinkLabel ll_demo;
  internal Button btn_add_name;
  internal Button btn_delete_selected2;
  internal Button btnDefault;
  internal Label lbLand;
  internal StringComboBox tbLand;
  internal Button btnEditBKZ;
  internal Button btnCurrencyDefault;
  internal Button btnEditBKZGroessen;

  //HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  //Das Ändern ist nur mit dem Windows Form-Designer möglich.
  //Bearbeiten Sie es nicht mit dem Code-Editor.
  [System.Diagnostics.DebuggerStepThrough()]
  private void InitializeComponent()
  {
    this.Label1 = new System.Windows.Forms.Label();
    this.tbFirma = new TextCurrencyEdit();
    this.Label2 = new System.Windows.Forms.Label();
    this.tbStrasse = new TextCurrencyEdit();
    this.Label18 = new System.Windows.Forms.Label();
    this.tbPLZ = new TextCurrencyEdit();
    this.Label17 = new System.Windows.Forms.Label();
    this.tbOrt = new TextCurrencyEdit();
    this.btn_add_name = new System.Windows.Forms.Button();
    this.Label13 = new System.Windows.Forms.Label();
    this.tbHomepage = new TextCurrencyEdit();
    this.Label12 = new System.Windows.Forms.Label();
    this.tbEMail = new TextCurrencyEdit();
    this.Label8 = new System.Windows.Forms.Label();
    this.tbTelefon = new TextCurrencyEdit();
    this.Label9 = new System.Windows.Forms.Label();
    this.tbFax = new TextCurrencyEdit();
    this.GroupBox9 = new System.Windows.Forms.GroupBox();
    this.Bemerkung = new LabeledTextBox();
    this.btnDefault = new System.Windows.Forms.Button();
    this.Branche = new System.Windows.Forms.ComboBox();
    this.lbBranche = new System.Windows.Forms.Label();
    this.Label4 = new System.Windows.Forms.Label();
    this.Label3 = new System.Windows.Forms.Label();
    this.Groesse = new DropDownCombo();
    this.lblVerbandskategorie = new System.Windows.Forms.Label();
    this.gbWaehrung = new System.Windows.Forms.GroupBox();
    this.btnCurrencyDefault = new System.Windows.Forms.Button();
    this.digits = new System.Windows.Forms.NumericUpDown();
    this.Label5 = new System.Windows.Forms.Label();
    this.exponent = new System.Windows.Forms.NumericUpDown();
    this.tbWaehrung = new TextCurrencyEdit();
    this.Label11 = new System.Windows.Forms.Label();
    this.tbExponentText = new TextCurrencyEdit();
    this.HeadedTable1 = new HeadedTable();
    this.TableTools1 = new TableTools();
    this.ll_demo = new System.Windows.Forms.LinkLabel();
    this.btn_delete_selected2 = new System.Windows.Forms.Button();
    this.lbLand = new System.Windows.Forms.Label();
    this.tbLand = new StringComboBox();
    this.btnEditBKZ = new System.Windows.Forms.Button();
    this.btnEditBKZGroessen = new System.Windows.Forms.Button();
    this.GroupBox9.SuspendLayout();
    this.gbWaehrung.SuspendLayout();
    (this.digits).BeginInit();
    (this.exponent).BeginInit();
    this.SuspendLayout();
    //
    //Label1
    //
    this.Label1.AutoSize = true;
    this.Label1.Location = new System.Drawing.Point(24, 30);
    this.Label1.Name = "Label1";
    this.Label1.Size = new System.Drawing.Size(45, 13);
    this.Label1.TabIndex = 28;
    this.Label1.Text = AllgemeinesTitles.Title("firma");
    //
    //tbFirma
    //
    this.tbFirma.CheckIntegralOnWrite = true;
    this.tbFirma.Location = new System.Drawing.Point(129, 23);
    this.tbFirma.Name = "tbFirma";
    this.tbFirma.Nummerisch = false;
    this.tbFirma.PositiveDouble = false;
    this.tbFirma.PositiveInteger = false;
    this.tbFirma.ReadOnlyAfterDirty = false;
    this.tbFirma.Size = new System.Drawing.Size(321, 20);
    this.tbFirma.TabIndex = 27;
    this.tbFirma.Tag = "";
    //
    //Label2
    //
    this.Label2.AutoSize = true;
    this.Label2.Location = new System.Drawing.Point(24, 60);
    this.Label2.Name = "Label2";
    this.Label2.Size = new System.Drawing.Size(40, 13);
    this.Label2.TabIndex = 30;
    this.Label2.Text = AllgemeinesTitles.Title("strasse");
    //
    //tbStrasse
    //
    this.tbStrasse.CheckIntegralOnWrite = true;
    this.tbStrasse.Location = new System.Drawing.Point(129, 53);
    this.tbStrasse.Name = "tbStrasse";
    this.tbStrasse.Nummerisch = false;
    this.tbStrasse.PositiveDouble = false;
    this.tbStrasse.PositiveInteger = false;
    this.tbStrasse.ReadOnlyAfterDirty = false;
    this.tbStrasse.Size = new System.Drawing.Size(321, 20);
    this.tbStrasse.TabIndex = 29;
    this.tbStrasse.Tag = "";
    //
    //Label18
    //
    this.Label18.AutoSize = true;
    this.Label18.Location = new System.Drawing.Point(24, 90);
    this.Label18.Name = "Label18";
    this.Label18.Size = new System.Drawing.Size(28, 13);
    this.Label18.TabIndex = 32;
    this.Label18.Text = AllgemeinesTitles.Title("plz");
    //
    //tbPLZ
    //
    this.tbPLZ.CheckIntegralOnWrite = true;
    this.tbPLZ.Location = new System.Drawing.Point(129, 83);
    this.tbPLZ.Name = "tbPLZ";
    this.tbPLZ.Nummerisch = false;
    this.tbPLZ.PositiveDouble = false;
    this.tbPLZ.PositiveInteger = false;
    this.tbPLZ.ReadOnlyAfterDirty = false;
    this.tbPLZ.Size = new System.Drawing.Size(321, 20);
    this.tbPLZ.TabIndex = 31;
    this.tbPLZ.Tag = "";
    //
    //Label17
    //
    this.Label17.AutoSize = true;
    this.Label17.Location = new System.Drawing.Point(24, 120);
    this.Label17.Name = "Label17";
    this.Label17.Size = new System.Drawing.Size(21, 13);
    this.Label17.TabIndex = 34;
    this.Label17.Text = AllgemeinesTitles.Title("ort");
    //
    //tbOrt
    //
    this.tbOrt.CheckIntegralOnWrite = true;
    this.tbOrt.Location = new System.Drawing.Point(129, 113);
    this.tbOrt.Name = "tbOrt";
    this.tbOrt.Nummerisch = false;
    this.tbOrt.PositiveDouble = false;
    this.tbOrt.PositiveInteger = false;
    this.tbOrt.ReadOnlyAfterDirty = false;
    this.tbOrt.Size = new System.Drawing.Size(321, 20);
    this.tbOrt.TabIndex = 33;
    this.tbOrt.Tag = "";
    //
    //btn_add_name
    //
    this.btn_add_name.Location = new System.Drawing.Point(12, 24);
    this.btn_add_name.Name = "btn_add_name";
    this.btn_add_name.Size = new System.Drawing.Size(29, 29);
    this.btn_add_name.TabIndex = 1;
    this.btn_add_name.Text = "+";
    //
    //Label13
    //
    this.Label13.AutoSize = true;
    this.Label13.Location = new System.Drawing.Point(24, 330);
    this.Label13.Name = "Label13";
    this.Label13.Size = new System.Drawing.Size(47, 13);
    this.Label13.TabIndex = 52;
    this.Label13.Text = AllgemeinesTitles.Title("homepage");
    //
    //tbHomepage
    //
    this.tbHomepage.CheckIntegralOnWrite = true;
    this.tbHomepage.Location = new System.Drawing.Point(129, 323);
    this.tbHomepage.Name = "tbHomepage";
    this.tbHomepage.Nummerisch = false;
    this.tbHomepage.PositiveDouble = false;
    this.tbHomepage.PositiveInteger = false;
    this.tbHomepage.ReadOnlyAfterDirty = false;
    this.tbHomepage.Size = new System.Drawing.Size(321, 20);
    this.tbHomepage.TabIndex = 51;
    this.tbHomepage.Tag = "";
    //
    //Label12
    //
    this.Label12.AutoSize = true;
    this.Label12.Location = new System.Drawing.Point(24, 300);
    this.Label12.Name = "Label12";
    this.Label12.Size = new System.Drawing.Size(31, 13);
    this.Label12.TabIndex = 50;
    this.Label12.Text = AllgemeinesTitles.Title("email");
    //
    //tbEMail
    //
    this.tbEMail.CheckIntegralOnWrite = true;
    this.tbEMail.Location = new System.Drawing.Point(129, 293);
    this.tbEMail.Name = "tbEMail";
    this.tbEMail.Nummerisch = false;
    this.tbEMail.PositiveDouble = false;
    this.tbEMail.PositiveInteger = false;
    this.tbEMail.ReadOnlyAfterDirty = false;
    this.tbEMail.Size = new System.Drawing.Size(321, 20);
    this.tbEMail.TabIndex = 49;
    this.tbEMail.Tag = "";
    //
    //Label8
    //
    this.Label8.AutoSize = true;
    this.Label8.Location = new System.Drawing.Point(24, 240);
    this.Label8.Name = "Label8";
    this.Label8.Size = new System.Drawing.Size(28, 13);
    this.Label8.TabIndex = 46;
    this.Label8.Text = AllgemeinesTitles.Title("tel");
    //
    //tbTelefon
    //
    this.tbTelefon.CheckIntegralOnWrite = true;
    this.tbTelefon.Location = new System.Drawing.Point(129, 233);
    this.tbTelefon.Name = "tbTelefon";
    this.tbTelefon.Nummerisch = false;
    this.tbTelefon.PositiveDouble = false;
    this.tbTelefon.PositiveInteger = false;
    this.tbTelefon.ReadOnlyAfterDirty = false;
    this.tbTelefon.Size = new System.Drawing.Size(321, 20);
    this.tbTelefon.TabIndex = 45;
    this.tbTelefon.Tag = "";
    //
    //Label9
    //
    this.Label9.AutoSize = true;
    this.Label9.Location = new System.Drawing.Point(24, 270);
    this.Label9.Name = "Label9";
    this.Label9.Size = new System.Drawing.Size(20, 13);
    this.Label9.TabIndex = 48;
    this.Label9.Text = AllgemeinesTitles.Title("fax");
    //
    //tbFax
    //
    this.tbFax.CheckIntegralOnWrite = true;
    this.tbFax.Location = new System.Drawing.Point(129, 263);
    this.tbFax.Name = "tbFax";
    this.tbFax.Nummerisch = false;
    this.tbFax.PositiveDouble = false;
    this.tbFax.PositiveInteger = false;
    this.tbFax.ReadOnlyAfterDirty = false;
    this.tbFax.Size = new System.Drawing.Size(321, 20);
    this.tbFax.TabIndex = 47;
    this.tbFax.Tag = "";
    //
    //GroupBox9
    //
    this.GroupBox9.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                    | System.Windows.Forms.AnchorStyles.Left) 
                    | System.Windows.Forms.AnchorStyles.Right);
    this.GroupBox9.Controls.AddRange(new System.Windows.Forms.Control[] {this.Bemerkung});
    this.GroupBox9.Location = new System.Drawing.Point(498, 231);
    this.GroupBox9.Name = "GroupBox9";
    this.GroupBox9.Size = new System.Drawing.Size(552, 197);
    this.GroupBox9.TabIndex = 54;
    this.GroupBox9.TabStop = false;
    this.GroupBox9.Text = AllgemeinesTitles.Title("bemerkung");
    //
    //Bemerkung
    //
    this.Bemerkung.BackColor = System.Drawing.SystemColors.Control;
    this.Bemerkung.Location = new System.Drawing.Point(6, 20);
    this.Bemerkung.Multiline = true;
    this.Bemerkung.Name = "Bemerkung";
    this.Bemerkung.ReadOnly = true;
    this.Bemerkung.Size = new System.Drawing.Size(540, 170);
    this.Bemerkung.TabIndex = 11;
    this.Bemerkung.Tag1 = "";
    //
    //btnDefault
    //
    this.btnDefault.Location = new System.Drawing.Point(481, 316);
    this.btnDefault.Name = "btnDefault";
    this.btnDefault.Size = new System.Drawing.Size(155, 21);
    this.btnDefault.TabIndex = 57;
    this.btnDefault.Text = "UP-Std. Einst. erstellen/öffnen";
    //
    //Branche
    //
    this.Branche.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
    this.Branche.Location = new System.Drawing.Point(194, 151);
    this.Branche.Name = "Branche";
    this.Branche.Size = new System.Drawing.Size(297, 21);
    this.Branche.TabIndex = 56;
    //
    //lbBranche
    //
    this.lbBranche.AutoSize = true;
    this.lbBranche.Location = new System.Drawing.Point(24, 179);
    this.lbBranche.Name = "lbBranche";
    this.lbBranche.Size = new System.Drawing.Size(44, 13);
    this.lbBranche.TabIndex = 58;
    this.lbBranche.Text = AllgemeinesTitles.Title("branchenindex");
    //
    //Label4
    //
    this.Label4.AutoSize = true;
    this.Label4.Location = new System.Drawing.Point(24, 210);
    this.Label4.Name = "Label4";
    this.Label4.Size = new System.Drawing.Size(51, 13);
    this.Label4.TabIndex = 37;
    this.Label4.Text = AllgemeinesTitles.Title("groesse");
    //
    //Label3
    //
    this.Label3.AutoSize = true;
    this.Label3.Location = new System.Drawing.Point(24, 151);
    this.Label3.Name = "Label3";
    this.Label3.Size = new System.Drawing.Size(57, 13);
    this.Label3.TabIndex = 36;
    this.Label3.Text = AllgemeinesTitles.Title("aktiv");
    //
    //Groesse
    //
    this.Groesse.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
    this.Groesse.ddList = null;
    this.Groesse.Location = new System.Drawing.Point(194, 203);
    this.Groesse.Name = "Groesse";
    this.Groesse.Size = new System.Drawing.Size(297, 21);
    this.Groesse.TabIndex = 40;
    //
    //lblVerbandskategorie
    //
    this.lblVerbandskategorie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
    this.lblVerbandskategorie.Location = new System.Drawing.Point(500, 151);
    this.lblVerbandskategorie.Name = "lblVerbandskategorie";
    this.lblVerbandskategorie.Size = new System.Drawing.Size(391, 22);
    this.lblVerbandskategorie.TabIndex = 39;
    this.lblVerbandskategorie.Text = AllgemeinesTitles.Title("verbandskategorie");
    this.lblVerbandskategorie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
    //
    //gbWaehrung
    //
    this.gbWaehrung.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
    this.gbWaehrung.Controls.AddRange(new System.Windows.Forms.Control[] {this.btnCurrencyDefault, this.digits, this.Label5, this.exponent, this.tbWaehrung, this.Label11, this.tbExponentText});
    this.gbWaehrung.Location = new System.Drawing.Point(750, 21);
    this.gbWaehrung.Name = "gbWaehrung";
    this.gbWaehrung.Size = new System.Drawing.Size(300, 181);
    this.gbWaehrung.TabIndex = 42;
    this.gbWaehrung.TabStop = false;
    this.gbWaehrung.Text = AllgemeinesTitles.Title("currency");
    //this.gbWaehrung.TextAlign = System.Drawing.ContentAlignment.TopRight;
    //
    //btnCurrencyDefault
    //
    this.btnCurrencyDefault.Location = new System.Drawing.Point(171, 147);
    this.btnCurrencyDefault.Name = "btnCurrencyDefault";
    this.btnCurrencyDefault.Size = new System.Drawing.Size(123, 23);
    this.btnCurrencyDefault.TabIndex = 30;
    this.btnCurrencyDefault.Text = "UP-Standard verwenden";
    //
    //digits
    //
    this.digits.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
    this.digits.Location = new System.Drawing.Point(63, 49);
    this.digits.Name = "digits";
    this.digits.Size = new System.Drawing.Size(72, 20);
    this.digits.TabIndex = 29;
    //
    //Label5
    //
    this.Label5.AutoSize = true;
    this.Label5.Location = new System.Drawing.Point(6, 51);
    this.Label5.Name = "Label5";
    this.Label5.Size = new System.Drawing.Size(33, 13);
    this.Label5.TabIndex = 28;
    this.Label5.Text = AllgemeinesTitles.Title("currencyformat");
    //
    //exponent
    //
    this.exponent.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
    this.exponent.Location = new System.Drawing.Point(63, 111);
    this.exponent.Name = "exponent";
    this.exponent.Size = new System.Drawing.Size(72, 20);
    this.exponent.TabIndex = 27;
    //
    //tbWaehrung
    //
    this.tbWaehrung.CheckIntegralOnWrite = true;
    this.tbWaehrung.Location = new System.Drawing.Point(102, 18);
    this.tbWaehrung.Name = "tbWaehrung";
    this.tbWaehrung.Nummerisch = false;
    this.tbWaehrung.PositiveDouble = false;
    this.tbWaehrung.PositiveInteger = false;
    this.tbWaehrung.ReadOnlyAfterDirty = false;
    this.tbWaehrung.Size = new System.Drawing.Size(192, 20);
    this.tbWaehrung.TabIndex = 26;
    this.tbWaehrung.Tag = "";
    //
    //Label11
    //
    this.Label11.AutoSize = true;
    this.Label11.Location = new System.Drawing.Point(6, 113);
    this.Label11.Name = "Label11";
    this.Label11.Size = new System.Drawing.Size(50, 13);
    this.Label11.TabIndex = 24;
    this.Label11.Text = AllgemeinesTitles.Title("exponenttext");
    //
    //tbExponentText
    //
    this.tbExponentText.CheckIntegralOnWrite = true;
    this.tbExponentText.Location = new System.Drawing.Point(102, 80);
    this.tbExponentText.Name = "tbExponentText";
    this.tbExponentText.Nummerisch = false;
    this.tbExponentText.PositiveDouble = false;
    this.tbExponentText.PositiveInteger = false;
    this.tbExponentText.ReadOnlyAfterDirty = false;
    this.tbExponentText.Size = new System.Drawing.Size(192, 20);
    this.tbExponentText.TabIndex = 25;
    this.tbExponentText.Tag = "";
    //
    //HeadedTable1
    //
    this.HeadedTable1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                    | System.Windows.Forms.AnchorStyles.Left));
    this.HeadedTable1.Location = new System.Drawing.Point(45, 24);
    this.HeadedTable1.matrix = null;
    this.HeadedTable1.Name = "HeadedTable1";
    this.HeadedTable1.Size = new System.Drawing.Size(414, 404);
    
    this.HeadedTable1.TabIndex = 3;
    this.HeadedTable1.title = "";
    //
    //TableTools1
    //
    this.TableTools1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                    | System.Windows.Forms.AnchorStyles.Left));
    this.TableTools1.ButtonSize = new System.Drawing.Size(29, 30);
    this.TableTools1.Divider = false;
    this.TableTools1.DropDownArrows = true;
    this.TableTools1.Location = new System.Drawing.Point(12, 28);
    this.TableTools1.Name = "TableTools1";
    this.TableTools1.ShowToolTips = true;
    this.TableTools1.Size = new System.Drawing.Size(29, 200);
    this.TableTools1.TabIndex = 2;
    //
    //ll_demo
    //
    this.ll_demo.AutoSize = true;
    this.ll_demo.Cursor = System.Windows.Forms.Cursors.Default;
    this.ll_demo.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
    this.ll_demo.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline;
    this.ll_demo.LinkColor = System.Drawing.Color.Blue;
    this.ll_demo.Location = new System.Drawing.Point(781, 434);
    this.ll_demo.Name = "ll_demo";
    this.ll_demo.Size = new System.Drawing.Size(42, 13);
    this.ll_demo.TabIndex = 55;
    this.ll_demo.TabStop = true;
    this.ll_demo.Text = "LinkLabel";
    //
    //btn_delete_selected2
    //
    this.btn_delete_selected2.Location = new System.Drawing.Point(12, 62);
    this.btn_delete_selected2.Name = "btn_delete_selected2";
    this.btn_delete_selected2.Size = new System.Drawing.Size(29, 30);
    this.btn_delete_selected2.TabIndex = 2;
    this.btn_delete_selected2.Text = "-";
    //
    //lbLand
    //
    this.lbLand.AutoSize = true;
    this.lbLand.Location = new System.Drawing.Point(24, 359);
    this.lbLand.Name = "lbLand";
    this.lbLand.Size = new System.Drawing.Size(28, 13);
    this.lbLand.TabIndex = 60;
    this.lbLand.Text = AllgemeinesTitles.Title("land");
    //
    //tbLand
    //
    this.tbLand.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                    | System.Windows.Forms.AnchorStyles.Left));
    this.tbLand.Location = new System.Drawing.Point(129, 356);
    this.tbLand.Name = "tbLand";
    this.tbLand.Size = new System.Drawing.Size(321, 21);
    this.tbLand.TabIndex = 61;
    //
    //btnEditBKZ
    //
    this.btnEditBKZ.Location = new System.Drawing.Point(194, 178);
    this.btnEditBKZ.Name = "btnEditBKZ";
    this.btnEditBKZ.Size = new System.Drawing.Size(130, 23);
    this.btnEditBKZ.TabIndex = 62;
    this.btnEditBKZ.Text = "Branchen defaults";
    //
    //btnEditBKZGroessen
    //
    this.btnEditBKZGroessen.Location = new System.Drawing.Point(194, 230);
    this.btnEditBKZGroessen.Name = "btnEditBKZGroessen";
    this.btnEditBKZGroessen.Size = new System.Drawing.Size(130, 23);
    this.btnEditBKZGroessen.TabIndex = 63;
    this.btnEditBKZGroessen.Text = "Größen defaults";
    //
    //Allgemeines
    //
    this.Controls.AddRange(new System.Windows.Forms.Control[] {this.btnEditBKZGroessen, this.btnEditBKZ, this.tbLand, this.lbLand, this.btn_delete_selected2, this.ll_demo, this.GroupBox9, this.btnDefault, this.Branche, this.lbBranche, this.Label13, this.tbHomepage, this.Label12, this.tbEMail, this.Label8, this.tbTelefon, this.Label9, this.tbFax, this.Label17, this.tbOrt, this.Label18, this.tbPLZ, this.Label2, this.tbStrasse, this.Label1, this.tbFirma, this.Label4, this.Label3, this.Groesse, this.lblVerbandskategorie, this.gbWaehrung, this.HeadedTable1, this.TableTools1, this.btn_add_name});
    this.Name = "Allgemeines";
    this.Size = new System.Drawing.Size(1075, 606);
    this.GroupBox9.ResumeLayout(false);
    this.gbWaehrung.ResumeLayout(false);
    this.gbWaehrung.PerformLayout();
    (this.digits).EndInit();
    (this.exponent).EndInit();
    this.ResumeLayout(false);
    this.PerformLayout();
  }	
}
}
