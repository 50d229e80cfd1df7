using Evdavik.Attachments;
using Evdavik.BasicApp;
using Evdavik.Controls;
using Evdavik.Services;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.UI;

namespace norlebex.Risiken.Forms
{
  partial class RisikoGeneralNeu
  {
    private System.ComponentModel.IContainer components = null;
    private Telerik.WinControls.UI.RadLayoutControl radLayoutControl1;
    private LayoutControlGroupItem BoxWechselwirkungen;
    private LayoutControlGroupItem BoxEinflussfaktoren;
    private LayoutControlGroupItem boxIndividuelleBeschreibung;
    private LayoutControlGroupItem boxAllgemeineBeschreibung;
    private RadLayoutControl radLayoutControl2;
    private ColoredTabControl coloredTabControl1;
    private LayoutControlItem layoutControlItem1;
    private LayoutControlItem layoutIdentification;
    private LayoutControlLabelItem lblDatum;
    private LayoutControlLabelItem lblFeld;
    private LayoutControlLabelItem lblBezeichnung;
    private LayoutControlLabelItem lblMitarbeiter;
    private LayoutControlLabelItem lblKategorie;
    private LayoutControlLabelItem layoutControlLabelItem10;
    private LayoutControlLabelItem layoutControlLabelItem11;
    public MitarbeiterBox TBOwner;
    private LayoutControlItem layoutControlItem3;
    private LayoutControlGroupItem boxHistorie;
    private LayoutControlGroupItem boxVerknüpfteRisikoen;
    private Telerik.WinControls.UI.RadTextBoxControl txtWechselwirkungen;
    private Telerik.WinControls.UI.RadTextBoxControl txtEinflussfaktoren;
    private Telerik.WinControls.UI.RadTextBoxControl txtIndividuelleBeschreibung;
    private Telerik.WinControls.UI.RadTextBoxControl txtAllgemeineBeschreibung;
    private LayoutControlItem layoutControlItem10;
    private LayoutControlItem layoutControlItem11;
    private LayoutControlItem layoutControlItem12;
    private LayoutControlItem layoutAllgemein;
    private AttachmentControl boxAttachment;
    private LayoutControlItem layoutControlItem15;
    private Telerik.WinControls.UI.RadDateTimePicker boxDatum;
    private LayoutControlItem layoutControlItem6;
    private Telerik.WinControls.UI.RadTextBoxControl boxBezeichnung;
    private Telerik.WinControls.UI.RadLabel boxKategorie;
    private Telerik.WinControls.UI.RadDropDownList boxFeld;
    private LayoutControlItem layoutControlItem17;
    private LayoutControlItem layoutControlItem16;
    private LayoutControlItem layoutControlItem18;
    private Telerik.WinControls.UI.RadGridView radGridView1;
    private LayoutControlItem layoutControlItem19;
    private BindingSource risikoHistorieBindingSource;
    private BindingSource feldItemBindingSource;
    private BindingSource RisikoBindingSource;
    private LayoutControlSplitterItem layoutControlSplitterItem1;
    private LayoutControlSplitterItem layoutControlSplitterItem2;
    private LayoutControlSplitterItem layoutControlSplitterItem3;
    private LayoutControlSplitterItem layoutControlSplitterItem4;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      Telerik.WinControls.UI.GridViewDateTimeColumn gridViewDateTimeColumn1 = new Telerik.WinControls.UI.GridViewDateTimeColumn();
      Telerik.WinControls.UI.GridViewTextBoxColumn gridViewTextBoxColumn1 = new Telerik.WinControls.UI.GridViewTextBoxColumn();
      Telerik.WinControls.UI.TableViewDefinition tableViewDefinition1 = new Telerik.WinControls.UI.TableViewDefinition();
      this.radLayoutControl1 = new Telerik.WinControls.UI.RadLayoutControl();
      this.radLayoutControl2 = new Telerik.WinControls.UI.RadLayoutControl();
      this.boxBezeichnung = new Telerik.WinControls.UI.RadTextBoxControl();
      this.RisikoBindingSource = new System.Windows.Forms.BindingSource(this.components);
      this.boxKategorie = new Telerik.WinControls.UI.RadLabel();
      this.TBOwner = new MitarbeiterBox();
      this.boxDatum = new Telerik.WinControls.UI.RadDateTimePicker();
      this.boxFeld = new Telerik.WinControls.UI.RadDropDownList();
      this.feldItemBindingSource = new System.Windows.Forms.BindingSource(this.components);
      this.layoutControlLabelItem10 = new LayoutControlLabelItem();
      this.layoutControlLabelItem11 = new LayoutControlLabelItem();
      this.lblDatum = new LayoutControlLabelItem();
      this.lblFeld = new LayoutControlLabelItem();
      this.lblBezeichnung = new LayoutControlLabelItem();
      this.lblMitarbeiter = new LayoutControlLabelItem();
      this.lblKategorie = new LayoutControlLabelItem();
      this.layoutControlItem3 = new LayoutControlItem();
      this.layoutControlItem6 = new LayoutControlItem();
      this.layoutControlItem17 = new LayoutControlItem();
      this.layoutControlItem16 = new LayoutControlItem();
      this.layoutControlItem18 = new LayoutControlItem();
      this.boxAttachment = new AttachmentControl();
      this.coloredTabControl1 = new ColoredTabControl();
      this.txtWechselwirkungen = new Telerik.WinControls.UI.RadTextBoxControl();
      this.txtEinflussfaktoren = new Telerik.WinControls.UI.RadTextBoxControl();
      this.txtIndividuelleBeschreibung = new Telerik.WinControls.UI.RadTextBoxControl();
      this.txtAllgemeineBeschreibung = new Telerik.WinControls.UI.RadTextBoxControl();
      this.radGridView1 = new Telerik.WinControls.UI.RadGridView();
      this.risikoHistorieBindingSource = new System.Windows.Forms.BindingSource(this.components);
      this.boxVerknüpfteRisikoen = new LayoutControlGroupItem();
      this.BoxWechselwirkungen = new LayoutControlGroupItem();
      this.layoutControlItem10 = new LayoutControlItem();
      this.BoxEinflussfaktoren = new LayoutControlGroupItem();
      this.layoutControlItem11 = new LayoutControlItem();
      this.boxIndividuelleBeschreibung = new LayoutControlGroupItem();
      this.layoutControlItem12 = new LayoutControlItem();
      this.boxAllgemeineBeschreibung = new LayoutControlGroupItem();
      this.layoutAllgemein = new LayoutControlItem();
      this.layoutControlItem1 = new LayoutControlItem();
      this.layoutIdentification = new LayoutControlItem();
      this.boxHistorie = new LayoutControlGroupItem();
      this.layoutControlItem19 = new LayoutControlItem();
      this.layoutControlItem15 = new LayoutControlItem();
      this.layoutControlSplitterItem1 = new Telerik.WinControls.UI.LayoutControlSplitterItem();
      this.layoutControlSplitterItem2 = new Telerik.WinControls.UI.LayoutControlSplitterItem();
      this.layoutControlSplitterItem3 = new Telerik.WinControls.UI.LayoutControlSplitterItem();
      this.layoutControlSplitterItem4 = new Telerik.WinControls.UI.LayoutControlSplitterItem();
      ((System.ComponentModel.ISupportInitialize)(this.radLayoutControl1)).BeginInit();
      this.radLayoutControl1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.radLayoutControl2)).BeginInit();
      this.radLayoutControl2.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.boxBezeichnung)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.RisikoBindingSource)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.boxKategorie)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.boxDatum)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.boxFeld)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.feldItemBindingSource)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtWechselwirkungen)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtEinflussfaktoren)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtIndividuelleBeschreibung)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtAllgemeineBeschreibung)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.radGridView1)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.radGridView1.MasterTemplate)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.risikoHistorieBindingSource)).BeginInit();
      this.SuspendLayout();
      // 
      // radLayoutControl1
      // 
      this.radLayoutControl1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.radLayoutControl1.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.radLayoutControl1.Controls.Add(this.radLayoutControl2);
      this.radLayoutControl1.Controls.Add(this.boxAttachment);
      this.radLayoutControl1.Controls.Add(this.coloredTabControl1);
      this.radLayoutControl1.Controls.Add(this.txtWechselwirkungen);
      this.radLayoutControl1.Controls.Add(this.txtEinflussfaktoren);
      this.radLayoutControl1.Controls.Add(this.txtIndividuelleBeschreibung);
      this.radLayoutControl1.Controls.Add(this.txtAllgemeineBeschreibung);
      this.radLayoutControl1.Controls.Add(this.radGridView1);
      this.radLayoutControl1.HiddenItems.AddRange(new Telerik.WinControls.RadItem[] {
            this.boxVerknüpfteRisikoen});
      this.radLayoutControl1.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.BoxWechselwirkungen,
            this.BoxEinflussfaktoren,
            this.boxIndividuelleBeschreibung,
            this.boxAllgemeineBeschreibung,
            this.layoutControlItem1,
            this.layoutIdentification,
            this.boxHistorie,
            this.layoutControlItem15,
            this.layoutControlSplitterItem1,
            this.layoutControlSplitterItem2,
            this.layoutControlSplitterItem3,
            this.layoutControlSplitterItem4});
      this.radLayoutControl1.Location = new System.Drawing.Point(0, 0);
      this.radLayoutControl1.Name = "radLayoutControl1";
      this.radLayoutControl1.Size = new System.Drawing.Size(567, 939);
      this.radLayoutControl1.TabIndex = 0;
      // 
      // radLayoutControl2
      // 
      this.radLayoutControl2.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.radLayoutControl2.Controls.Add(this.boxBezeichnung);
      this.radLayoutControl2.Controls.Add(this.boxKategorie);
      this.radLayoutControl2.Controls.Add(this.TBOwner);
      this.radLayoutControl2.Controls.Add(this.boxDatum);
      this.radLayoutControl2.Controls.Add(this.boxFeld);
      this.radLayoutControl2.HiddenItems.AddRange(new Telerik.WinControls.RadItem[] {
            this.layoutControlLabelItem10,
            this.layoutControlLabelItem11});
      this.radLayoutControl2.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.lblDatum,
            this.lblFeld,
            this.lblBezeichnung,
            this.lblMitarbeiter,
            this.lblKategorie,
            this.layoutControlItem3,
            this.layoutControlItem6,
            this.layoutControlItem17,
            this.layoutControlItem16,
            this.layoutControlItem18});
      this.radLayoutControl2.Location = new System.Drawing.Point(3, 29);
      this.radLayoutControl2.MinimumSize = new System.Drawing.Size(0, 138);
      this.radLayoutControl2.Name = "radLayoutControl2";
      this.radLayoutControl2.RootElement.ControlBounds = new System.Drawing.Rectangle(3, 29, 200, 138);
      this.radLayoutControl2.RootElement.MinSize = new System.Drawing.Size(0, 138);
      this.radLayoutControl2.RootElement.StretchVertically = false;
      this.radLayoutControl2.Size = new System.Drawing.Size(406, 138);
      this.radLayoutControl2.TabIndex = 1;
      // 
      // boxBezeichnung
      // 
      this.boxBezeichnung.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.boxBezeichnung.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.RisikoBindingSource, "titel", true));
      this.boxBezeichnung.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.boxBezeichnung.Location = new System.Drawing.Point(49, 81);
      this.boxBezeichnung.Name = "boxBezeichnung";
      this.boxBezeichnung.Size = new System.Drawing.Size(354, 20);
      this.boxBezeichnung.TabIndex = 3;
      // 
      // RisikoBindingSource
      // 
      this.RisikoBindingSource.DataSource = typeof(teldarel.data.Risiko);
      // 
      // boxKategorie
      // 
      this.boxKategorie.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.boxKategorie.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.boxKategorie.Location = new System.Drawing.Point(49, 31);
      this.boxKategorie.Name = "boxKategorie";
      this.boxKategorie.RootElement.ControlBounds = new System.Drawing.Rectangle(49, 31, 100, 18);
      this.boxKategorie.Size = new System.Drawing.Size(57, 16);
      this.boxKategorie.TabIndex = 1;
      this.boxKategorie.Text = "radLabel1";
      // 
      // TBOwner
      // 
      this.TBOwner.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
      this.TBOwner.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
      this.TBOwner.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource;
      this.TBOwner.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.RisikoBindingSource, "owner", true));
      this.TBOwner.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.TBOwner.Location = new System.Drawing.Point(49, 107);
      this.TBOwner.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
      this.TBOwner.MaximumSize = new System.Drawing.Size(602, 40);
      this.TBOwner.Name = "TBOwner";
      this.TBOwner.Size = new System.Drawing.Size(354, 21);
      this.TBOwner.TabIndex = 4;
      // 
      // boxDatum
      // 
      this.boxDatum.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.boxDatum.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.RisikoBindingSource, "erfassungsdatum", true));
      this.boxDatum.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.boxDatum.Location = new System.Drawing.Point(49, 4);
      this.boxDatum.Name = "boxDatum";
      this.boxDatum.Size = new System.Drawing.Size(354, 18);
      this.boxDatum.TabIndex = 0;
      this.boxDatum.TabStop = false;
      this.boxDatum.Text = "Dienstag, 24. August 2021";
      this.boxDatum.Value = new System.DateTime(2021, 8, 24, 8, 32, 11, 27);
      // 
      // boxFeld
      // 
      this.boxFeld.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.boxFeld.DataBindings.Add(new System.Windows.Forms.Binding("SelectedValue", this.RisikoBindingSource, "feld", true));
      this.boxFeld.DataSource = this.feldItemBindingSource;
      this.boxFeld.DisplayMember = "label";
      this.boxFeld.DropDownAnimationEnabled = true;
      this.boxFeld.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.boxFeld.Location = new System.Drawing.Point(49, 56);
      this.boxFeld.Name = "boxFeld";
      this.boxFeld.Size = new System.Drawing.Size(354, 18);
      this.boxFeld.TabIndex = 2;
      this.boxFeld.ValueMember = "key";
      // 
      // feldItemBindingSource
      // 
      this.feldItemBindingSource.DataSource = typeof(FeldItem);
      // 
      // layoutControlLabelItem10
      // 
      this.layoutControlLabelItem10.Bounds = new System.Drawing.Rectangle(400, 0, 399, 26);
      this.layoutControlLabelItem10.DrawText = false;
      this.layoutControlLabelItem10.Name = "layoutControlLabelItem10";
      // 
      // layoutControlLabelItem11
      // 
      this.layoutControlLabelItem11.Bounds = new System.Drawing.Rectangle(400, 78, 399, 26);
      this.layoutControlLabelItem11.DrawText = false;
      this.layoutControlLabelItem11.Name = "layoutControlLabelItem11";
      // 
      // lblDatum
      // 
      this.lblDatum.Bounds = new System.Drawing.Rectangle(0, 0, 46, 26);
      this.lblDatum.Name = "lblDatum";
      this.lblDatum.Text = "Datum";
      // 
      // lblFeld
      // 
      this.lblFeld.Bounds = new System.Drawing.Rectangle(0, 52, 46, 26);
      this.lblFeld.Name = "lblFeld";
      this.lblFeld.Text = "Risikofeld";
      // 
      // lblBezeichnung
      // 
      this.lblBezeichnung.Bounds = new System.Drawing.Rectangle(0, 78, 46, 26);
      this.lblBezeichnung.Name = "lblBezeichnung";
      this.lblBezeichnung.Text = "Risikobezeichnung";
      // 
      // lblMitarbeiter
      // 
      this.lblMitarbeiter.AutoSizeMode = Telerik.WinControls.RadAutoSizeMode.WrapAroundChildren;
      this.lblMitarbeiter.Bounds = new System.Drawing.Rectangle(0, 104, 46, 26);
      this.lblMitarbeiter.Name = "lblMitarbeiter";
      this.lblMitarbeiter.Text = "Risikobeauftragter";
      // 
      // lblKategorie
      // 
      this.lblKategorie.Bounds = new System.Drawing.Rectangle(0, 26, 46, 26);
      this.lblKategorie.Name = "lblKategorie";
      this.lblKategorie.Text = "Kategorie";
      // 
      // layoutControlItem3
      // 
      this.layoutControlItem3.AssociatedControl = this.TBOwner;
      this.layoutControlItem3.Bounds = new System.Drawing.Rectangle(46, 104, 360, 26);
      this.layoutControlItem3.ControlVerticalAlignment = Telerik.WinControls.UI.RadVerticalAlignment.Stretch;
      this.layoutControlItem3.Name = "layoutControlItem3";
      this.layoutControlItem3.Text = "";
      // 
      // layoutControlItem6
      // 
      this.layoutControlItem6.AssociatedControl = this.boxDatum;
      this.layoutControlItem6.Bounds = new System.Drawing.Rectangle(46, 0, 360, 26);
      this.layoutControlItem6.ControlVerticalAlignment = Telerik.WinControls.UI.RadVerticalAlignment.Stretch;
      this.layoutControlItem6.Name = "layoutControlItem6";
      this.layoutControlItem6.Text = "Dienstag, 24. August 2021";
      // 
      // layoutControlItem17
      // 
      this.layoutControlItem17.AssociatedControl = this.boxFeld;
      this.layoutControlItem17.Bounds = new System.Drawing.Rectangle(46, 52, 360, 26);
      this.layoutControlItem17.ControlVerticalAlignment = Telerik.WinControls.UI.RadVerticalAlignment.Stretch;
      this.layoutControlItem17.Name = "layoutControlItem17";
      this.layoutControlItem17.Text = "radDropDownList1";
      // 
      // layoutControlItem16
      // 
      this.layoutControlItem16.AssociatedControl = this.boxKategorie;
      this.layoutControlItem16.BackColor = System.Drawing.Color.Lavender;
      this.layoutControlItem16.Bounds = new System.Drawing.Rectangle(46, 26, 360, 26);
      this.layoutControlItem16.ControlVerticalAlignment = Telerik.WinControls.UI.RadVerticalAlignment.Stretch;
      this.layoutControlItem16.Name = "layoutControlItem16";
      this.layoutControlItem16.Text = "radLabel1";
      // 
      // layoutControlItem18
      // 
      this.layoutControlItem18.AssociatedControl = this.boxBezeichnung;
      this.layoutControlItem18.Bounds = new System.Drawing.Rectangle(46, 78, 360, 26);
      this.layoutControlItem18.Name = "layoutControlItem18";
      this.layoutControlItem18.Text = "";
      // 
      // boxAttachment
      // 
      this.boxAttachment.AutoScroll = true;
      this.boxAttachment.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.boxAttachment.BackColor = System.Drawing.Color.Transparent;
      this.boxAttachment.Dock = System.Windows.Forms.DockStyle.Fill;
      this.boxAttachment.Location = new System.Drawing.Point(415, 29);
      this.boxAttachment.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
      this.boxAttachment.MaximumSize = new System.Drawing.Size(400, 130);
      this.boxAttachment.MinimumSize = new System.Drawing.Size(200, 130);
      this.boxAttachment.Name = "boxAttachment";
      this.boxAttachment.Padding = new System.Windows.Forms.Padding(0, 5, 0, 0);
      this.boxAttachment.Size = new System.Drawing.Size(200, 130);
      this.boxAttachment.TabIndex = 1;
      // 
      // coloredTabControl1
      // 
      this.coloredTabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
      this.coloredTabControl1.CurSel = 0;
      this.coloredTabControl1.Location = new System.Drawing.Point(3, 3);
      this.coloredTabControl1.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
      this.coloredTabControl1.Name = "coloredTabControl1";
      this.coloredTabControl1.Size = new System.Drawing.Size(561, 20);
      this.coloredTabControl1.TabIndex = 0;
      // 
      // txtWechselwirkungen
      // 
      this.txtWechselwirkungen.AcceptsReturn = true;
      this.txtWechselwirkungen.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.RisikoBindingSource, "RisikoWechselwirkungen", true));
      this.txtWechselwirkungen.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.txtWechselwirkungen.Location = new System.Drawing.Point(7, 459);
      this.txtWechselwirkungen.Multiline = true;
      this.txtWechselwirkungen.Name = "txtWechselwirkungen";
      this.txtWechselwirkungen.Size = new System.Drawing.Size(553, 21);
      this.txtWechselwirkungen.TabIndex = 5;
      // 
      // txtEinflussfaktoren
      // 
      this.txtEinflussfaktoren.AcceptsReturn = true;
      this.txtEinflussfaktoren.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.RisikoBindingSource, "RisikoEinflussfaktoren", true));
      this.txtEinflussfaktoren.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.txtEinflussfaktoren.Location = new System.Drawing.Point(7, 401);
      this.txtEinflussfaktoren.Multiline = true;
      this.txtEinflussfaktoren.Name = "txtEinflussfaktoren";
      this.txtEinflussfaktoren.RootElement.MinSize = new System.Drawing.Size(0, 0);
      this.txtEinflussfaktoren.Size = new System.Drawing.Size(553, 20);
      this.txtEinflussfaktoren.TabIndex = 4;
      // 
      // txtIndividuelleBeschreibung
      // 
      this.txtIndividuelleBeschreibung.AcceptsReturn = true;
      this.txtIndividuelleBeschreibung.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.RisikoBindingSource, "RisikoIndividuelleBeschreibung", true));
      this.txtIndividuelleBeschreibung.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.txtIndividuelleBeschreibung.Location = new System.Drawing.Point(7, 305);
      this.txtIndividuelleBeschreibung.Multiline = true;
      this.txtIndividuelleBeschreibung.Name = "txtIndividuelleBeschreibung";
      this.txtIndividuelleBeschreibung.RootElement.MinSize = new System.Drawing.Size(0, 0);
      this.txtIndividuelleBeschreibung.Size = new System.Drawing.Size(553, 58);
      this.txtIndividuelleBeschreibung.TabIndex = 3;
      // 
      // txtAllgemeineBeschreibung
      // 
      this.txtAllgemeineBeschreibung.AcceptsReturn = true;
      this.txtAllgemeineBeschreibung.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.RisikoBindingSource, "Risikobeschreibung", true));
      this.txtAllgemeineBeschreibung.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.txtAllgemeineBeschreibung.Location = new System.Drawing.Point(7, 197);
      this.txtAllgemeineBeschreibung.Multiline = true;
      this.txtAllgemeineBeschreibung.Name = "txtAllgemeineBeschreibung";
      this.txtAllgemeineBeschreibung.Size = new System.Drawing.Size(553, 70);
      this.txtAllgemeineBeschreibung.TabIndex = 2;
      // 
      // radGridView1
      // 
      this.radGridView1.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.radGridView1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.radGridView1.Location = new System.Drawing.Point(7, 518);
      this.radGridView1.MasterTemplate.AddNewRowPosition = Telerik.WinControls.UI.SystemRowPosition.Bottom;
      this.radGridView1.MasterTemplate.AutoGenerateColumns = false;
      gridViewDateTimeColumn1.FieldName = "Datum";
      gridViewDateTimeColumn1.HeaderText = "Datum";
      gridViewDateTimeColumn1.IsAutoGenerated = true;
      gridViewDateTimeColumn1.Name = "Datum";
      gridViewDateTimeColumn1.Width = 120;
      gridViewTextBoxColumn1.FieldName = "Comment";
      gridViewTextBoxColumn1.HeaderText = "Ereignis";
      gridViewTextBoxColumn1.IsAutoGenerated = true;
      gridViewTextBoxColumn1.Name = "Comment";
      gridViewTextBoxColumn1.Width = 250;
      this.radGridView1.MasterTemplate.Columns.AddRange(new Telerik.WinControls.UI.GridViewDataColumn[] {
            gridViewDateTimeColumn1,
            gridViewTextBoxColumn1});
      this.radGridView1.MasterTemplate.DataSource = this.risikoHistorieBindingSource;
      this.radGridView1.MasterTemplate.ShowFilteringRow = false;
      this.radGridView1.MasterTemplate.ViewDefinition = tableViewDefinition1;
      this.radGridView1.Name = "radGridView1";
      this.radGridView1.ShowGroupPanel = false;
      this.radGridView1.Size = new System.Drawing.Size(553, 414);
      this.radGridView1.TabIndex = 6;
      // 
      // risikoHistorieBindingSource
      // 
      this.risikoHistorieBindingSource.DataSource = typeof(teldarel.data.RisikoHistorie);
      // 
      // boxVerknüpfteRisikoen
      // 
      this.boxVerknüpfteRisikoen.Bounds = new System.Drawing.Rectangle(0, 574, 822, 275);
      this.boxVerknüpfteRisikoen.Name = "boxVerknüpfteRisikoen";
      this.boxVerknüpfteRisikoen.StretchHorizontally = true;
      this.boxVerknüpfteRisikoen.Text = "Verknüpfte Risiken";
      this.boxVerknüpfteRisikoen.Visibility = Telerik.WinControls.ElementVisibility.Hidden;
      // 
      // BoxWechselwirkungen
      // 
      this.BoxWechselwirkungen.Bounds = new System.Drawing.Rectangle(0, 432, 567, 55);
      this.BoxWechselwirkungen.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.layoutControlItem10});
      this.BoxWechselwirkungen.Name = "BoxWechselwirkungen";
      this.BoxWechselwirkungen.Text = "Wechselwirkungen";
      this.BoxWechselwirkungen.ToolTipText = "Bitte beschreieben Sie hier die Wechselwirkung dieses Risikos mit anderen Risiken" +
          "";
      // 
      // layoutControlItem10
      // 
      this.layoutControlItem10.AssociatedControl = this.txtWechselwirkungen;
      this.layoutControlItem10.Bounds = new System.Drawing.Rectangle(0, 0, 559, 27);
      this.layoutControlItem10.Name = "layoutControlItem10";
      this.layoutControlItem10.Text = "layoutControlItem10";
      // 
      // BoxEinflussfaktoren
      // 
      this.BoxEinflussfaktoren.Bounds = new System.Drawing.Rectangle(0, 374, 567, 54);
      this.BoxEinflussfaktoren.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.layoutControlItem11});
      this.BoxEinflussfaktoren.Name = "BoxEinflussfaktoren";
      this.BoxEinflussfaktoren.Text = "Einflussfaktoren";
      this.BoxEinflussfaktoren.ToolTipText = "Bitte beschreieben Sie hier die Einflussfaktoren auf die Wirkung des Risikos";
      // 
      // layoutControlItem11
      // 
      this.layoutControlItem11.AssociatedControl = this.txtEinflussfaktoren;
      this.layoutControlItem11.Bounds = new System.Drawing.Rectangle(0, 0, 559, 26);
      this.layoutControlItem11.Name = "layoutControlItem11";
      this.layoutControlItem11.Text = "layoutControlItem11";
      // 
      // boxIndividuelleBeschreibung
      // 
      this.boxIndividuelleBeschreibung.Bounds = new System.Drawing.Rectangle(0, 278, 567, 92);
      this.boxIndividuelleBeschreibung.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.layoutControlItem12});
      this.boxIndividuelleBeschreibung.Name = "boxIndividuelleBeschreibung";
      this.boxIndividuelleBeschreibung.Text = "IndividuelleBeschreibung";
      // 
      // layoutControlItem12
      // 
      this.layoutControlItem12.AssociatedControl = this.txtIndividuelleBeschreibung;
      this.layoutControlItem12.Bounds = new System.Drawing.Rectangle(0, 0, 559, 64);
      this.layoutControlItem12.Name = "layoutControlItem12";
      this.layoutControlItem12.Text = "layoutControlItem12";
      // 
      // boxAllgemeineBeschreibung
      // 
      this.boxAllgemeineBeschreibung.Bounds = new System.Drawing.Rectangle(0, 170, 567, 104);
      this.boxAllgemeineBeschreibung.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.layoutAllgemein});
      this.boxAllgemeineBeschreibung.Name = "boxAllgemeineBeschreibung";
      this.boxAllgemeineBeschreibung.Text = "AllgemeineBeschreibung";
      // 
      // layoutAllgemein
      // 
      this.layoutAllgemein.AssociatedControl = this.txtAllgemeineBeschreibung;
      this.layoutAllgemein.Bounds = new System.Drawing.Rectangle(0, 0, 559, 76);
      this.layoutAllgemein.Name = "layoutAllgemein";
      this.layoutAllgemein.Text = "layoutControlItem13";
      // 
      // layoutControlItem1
      // 
      this.layoutControlItem1.AssociatedControl = this.coloredTabControl1;
      this.layoutControlItem1.Bounds = new System.Drawing.Rectangle(0, 0, 567, 26);
      this.layoutControlItem1.Name = "layoutControlItem1";
      this.layoutControlItem1.Text = "";
      // 
      // layoutIdentification
      // 
      this.layoutIdentification.AssociatedControl = this.radLayoutControl2;
      this.layoutIdentification.Bounds = new System.Drawing.Rectangle(0, 26, 412, 144);
      this.layoutIdentification.MinSize = new System.Drawing.Size(46, 144);
      this.layoutIdentification.Name = "layoutIdentification";
      this.layoutIdentification.StretchVertically = false;
      this.layoutIdentification.Text = "layoutControlItem2";
      // 
      // boxHistorie
      // 
      this.boxHistorie.Bounds = new System.Drawing.Rectangle(0, 491, 567, 448);
      this.boxHistorie.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.layoutControlItem19});
      this.boxHistorie.Name = "boxHistorie";
      this.boxHistorie.Text = "Historie";
      // 
      // layoutControlItem19
      // 
      this.layoutControlItem19.AssociatedControl = this.radGridView1;
      this.layoutControlItem19.Bounds = new System.Drawing.Rectangle(0, 0, 559, 420);
      this.layoutControlItem19.Name = "layoutControlItem19";
      this.layoutControlItem19.Text = "layoutControlItem19";
      // 
      // layoutControlItem15
      // 
      this.layoutControlItem15.AssociatedControl = this.boxAttachment;
      this.layoutControlItem15.Bounds = new System.Drawing.Rectangle(412, 26, 155, 144);
      this.layoutControlItem15.Name = "layoutControlItem15";
      this.layoutControlItem15.Text = "";
      // 
      // layoutControlSplitterItem1
      // 
      this.layoutControlSplitterItem1.Bounds = new System.Drawing.Rectangle(0, 274, 567, 4);
      this.layoutControlSplitterItem1.Name = "layoutControlSplitterItem1";
      // 
      // layoutControlSplitterItem2
      // 
      this.layoutControlSplitterItem2.Bounds = new System.Drawing.Rectangle(0, 370, 567, 4);
      this.layoutControlSplitterItem2.Name = "layoutControlSplitterItem2";
      // 
      // layoutControlSplitterItem3
      // 
      this.layoutControlSplitterItem3.Bounds = new System.Drawing.Rectangle(0, 428, 567, 4);
      this.layoutControlSplitterItem3.Name = "layoutControlSplitterItem3";
      // 
      // layoutControlSplitterItem4
      // 
      this.layoutControlSplitterItem4.Bounds = new System.Drawing.Rectangle(0, 487, 567, 4);
      this.layoutControlSplitterItem4.Name = "layoutControlSplitterItem4";
      // 
      // RisikoGeneralNeu
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.AutoScroll = true;
      this.Controls.Add(this.radLayoutControl1);
      this.Name = "RisikoGeneralNeu";
      this.Size = new System.Drawing.Size(567, 755);
      ((System.ComponentModel.ISupportInitialize)(this.radLayoutControl1)).EndInit();
      this.radLayoutControl1.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.radLayoutControl2)).EndInit();
      this.radLayoutControl2.ResumeLayout(false);
      this.radLayoutControl2.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.boxBezeichnung)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.RisikoBindingSource)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.boxKategorie)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.boxDatum)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.boxFeld)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.feldItemBindingSource)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtWechselwirkungen)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtEinflussfaktoren)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtIndividuelleBeschreibung)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtAllgemeineBeschreibung)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.radGridView1.MasterTemplate)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.radGridView1)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.risikoHistorieBindingSource)).EndInit();
      this.ResumeLayout(false);

    }

    #endregion
  }
}
