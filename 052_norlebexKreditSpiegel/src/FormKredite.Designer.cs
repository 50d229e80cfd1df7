using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
// using Evdavik.Base;
using norlebex.Divers;
using norlebex.uprofil;

using Evdavik.Render;
using Evdavik.Documents;
// using norlebex.Common;
using teldarel.data;
using Evdavik.Services;

namespace norlebex.KreditSpiegel
{
  public class FormKredite :
    BaseControl, IRendering, ICultureChanged
  {
    #region statics
    public static RenderInfo[] CreateRI()
    {
      return new RenderInfo[]{
        new RenderKreditErgebnisse(),
        new RenderKreditErgebnisse(){ GroupByBank = true }
      };
    }
    #endregion
    #region IRendering

    public Image PaintSelectionToImage()
    {
      return m_form.PaintSelectionToImage();
    }
    public Image PaintToImage()
    {
      return m_form.PaintToImage();
    }
    public void Render()
    {
      m_form.render();
    }
    public void SetData(Paragraph r)
    {
      SetDataRI(r, m_ki);
    }
    public void SetDataRI(Paragraph r, Kreditinventar ki)
    {
      foreach (RenderInfo ri in r.Statements())
        if (ri is IRenderDocument )
          (ri as IRenderDocument).SetDocument(m_doc);
    }
    public void SetKreditInventar(Kreditinventar ki, IDocument doc)
    {
      if (m_ki != null)
      {
        m_ki.KreditAdded -= OnKreditAdded;
        m_ki.KreditDeleted -= OnKreditDeleted;
      }
      m_ki = ki;
      m_doc = doc;
      if (m_ki != null)
      {
        m_ki.KreditAdded += OnKreditAdded;
        m_ki.KreditDeleted += OnKreditDeleted;
      }
    }
    public Evdavik.Render.RenderInfo[] Selection
    {
      get { return m_form.Selection; }
    }
    #endregion
    protected IDocument m_doc;
    protected RenderedForm m_form;
    protected Paragraph m_rc;
    protected Kreditinventar m_ki;
    protected MenuKredit[] m_neuekredite;
    private FlatButton ButtonCompute;
    private FlatButton ButtonNew;
    protected MenuKredite m_menu;

    public FormKredite(Kreditinventar ki, IDocument doc, MenuKredit[] neuekredite)
    {
      InitializeComponent();
      Evdavik.Basics.ResourceCulture.Handle(this);
      m_neuekredite = neuekredite;
      this.SetKreditInventar(ki, doc);
      m_rc = new Paragraph(CreateRI(), this);

      RenderedForm form = new RenderedForm(new Report(m_rc));
      form.Location = new Point(16, 40);
      form.Size = new Size(this.Width - 32, this.Height - 50);
      form.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      this.m_form = form;
      Controls.Add(form);
      ButtonCompute.Click += new EventHandler(ButtonCompute_Click);
      ButtonNew.Click += new EventHandler(ButtonNew_Click);
    }

    private void ButtonCompute_Click(object sender, EventArgs e)
    {
      if (System.Windows.Forms.MessageBox.Show(Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.AlleKrediteErsetzen"], "Warnung", MessageBoxButtons.YesNo) == DialogResult.Yes)
      {
        m_ki.ClearKredite();
        BaseKredit disp = KSSetup.CreateDispo();
        BaseKredit tilg = KSSetup.CreateTilgung();
        Jahresabschluesse Ist = m_doc.IstJahresabschluesse();
        if (Ist != null)
        {
          double earnings = Ist.letzter()["zinsaufwendungen"] / Ist.letzter()["verzinslicheVerbindlichkeiten"];
          bool hasRate = !double.IsNaN(earnings) && !double.IsInfinity(earnings);
          disp.anfang = Ist.letzter().enddate.AddDays(1);
          disp.nominal = Ist.letzter()["verbindlichkeitenBanken"];
          disp.Phasen[0].PeriodInMonths = 1;
          if (hasRate)
            disp.Phasen[0].Zinssatz.Festzins = earnings;
          tilg.anfang = disp.anfang;
          tilg.nominal = Ist.letzter()["langfristigeBankverbindlichkeiten"];
          if (Ist.Length > 1)
            (tilg.Phasen[1] as PhaseTilgung).tilgungsbetrag = tilg.nominal - Ist[Ist.Length - 2]["langfristigeBankverbindlichkeiten"];
          tilg.Phasen[1].PeriodInMonths = 12;
          if (hasRate)
            tilg.Phasen[1].Zinssatz.Festzins = earnings;
          tilg.Phasen[1].TotalLength = new DaySpan(6, 0, 0);
        }
        m_ki.AddKredit(disp);
        m_ki.AddKredit(tilg);
      }
    }

    private void ButtonNew_Click(object sender, EventArgs e)
    {
      this.m_menu = new MenuKredite(this.m_neuekredite, this.m_ki);
      this.m_menu.ContextMenu.Show(this, new Point(this.ButtonNew.Left, this.ButtonNew.Bottom));
    }
    protected void OnKreditAdded(BaseKredit k)
    {
      m_form.render();
    }
    protected void OnKreditDeleted(BaseKredit k)
    {
      m_form.render();
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && m_ki != null)
      {
        m_ki.KreditAdded -= OnKreditAdded;
        m_ki.KreditDeleted -= OnKreditDeleted;
      }
      if (disposing && (this.components != null))
      {
        this.components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Windows Form Designer generated code

    private MenuItem MenuTilgungFix;
    private MenuItem MenuEndzahlungFix;
    private System.ComponentModel.IContainer components;

    [DebuggerStepThrough()]
    private void InitializeComponent()
    {
      this.MenuTilgungFix = new System.Windows.Forms.MenuItem();
      this.MenuEndzahlungFix = new System.Windows.Forms.MenuItem();
      this.ButtonNew = new Evdavik.BaseCtrl.FlatButton();
      this.ButtonCompute = new Evdavik.BaseCtrl.FlatButton();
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
      this.ButtonNew.Size = new System.Drawing.Size(94, 23);
      this.ButtonNew.TabIndex = 2;
      this.ButtonNew.Text = "Neuer Kredit";
      // 
      // ButtonCompute
      // 
      this.ButtonCompute.BackColor = System.Drawing.Color.White;
      this.ButtonCompute.data = null;
      this.ButtonCompute.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
      this.ButtonCompute.ForeColor = System.Drawing.Color.Black;
      this.ButtonCompute.Location = new System.Drawing.Point(120, 6);
      this.ButtonCompute.Name = "ButtonCompute";
      this.ButtonCompute.Size = new System.Drawing.Size(152, 23);
      this.ButtonCompute.TabIndex = 3;
      this.ButtonCompute.Text = "Aus Ist-Daten berechnen";
      // 
      // FormKredite
      // 
      this.AutoScroll = true;
      this.Controls.Add(this.ButtonCompute);
      this.Controls.Add(this.ButtonNew);
      this.Name = "FormKredite";
      this.Size = new System.Drawing.Size(502, 168);
      this.ResumeLayout(false);
    }
    #endregion
    public void OnCultureChanged()
    {
      ILocalizeString trans = Evdavik.Services._CentralServices.Translator(Central.Instance);
      ButtonNew.Text = trans["VC.NeuerKredit"];
      ButtonCompute.Text = trans["VC.AusIstDatenBerechnen"];
      MenuTilgungFix.Text= trans["VC.Tilgungskredit"];
      MenuEndzahlungFix.Text = trans["VC.Endzahlung"];
    }
  }
}
