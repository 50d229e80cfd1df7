// using norlebex.uprofil.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Fluctuation;
using Evdavik.Formatting;
using teldarel.data;
using Evdavik.Services;
using System;
using System.Linq;
using System.Windows.Forms;

namespace norlebex.Risiken
{
  /// <summary>
  /// Dialog zum Anzeigen und Eingeben von Planungsunsicherheiten, variablen Anteilen
  /// und Korrelationen
  /// </summary>
  public partial class FormPlanungsunsicherheiten : BaseControl
  {
    /// <summary>
    /// Bestimmt üblicherweise anzuzeigende Gruppen
    /// </summary>
    protected PUSections m_DisabledSections;

    /// <summary>
    /// derzeitiges Dokument
    /// </summary>
    protected SchwankungenDocument m_schwdoc;

    /// <summary>
    /// erstelle die IT, initialisiere Komponenten
    /// </summary>
    public FormPlanungsunsicherheiten() { InitializeComponent(); }

    /// <summary>
    /// Wähle aus, ob einzelne Gruppen von vornherein ausgeblendet werden sollen.
    /// </summary>
    public PUSections DisabledSections
    {
      get { return m_DisabledSections; }
      set
      {
        // On a change of the mask, each set flag hides its section. The Fremdwaehrungen flag
        // instead switches the Fremdwährungen option of planungsunsicherheiten off. Example:
        // PUSections.Comment | PUSections.Kreditrahmen hides the comment box and the credit-line
        // control and leaves the other sections visible.
        if (m_DisabledSections != value)
        {
          m_DisabledSections = value;
          planungsunsicherheiten.Visible = 0 == (m_DisabledSections & PUSections.PU);
          variableAnteile.Visible = 0 == (m_DisabledSections & PUSections.VarAnteile);
          planungsunsicherheiten.Fremdwährungen = 0 == (m_DisabledSections & PUSections.Fremdwaehrungen);
          korrelationsKoeffizienten.Visible = 0 == (m_DisabledSections & PUSections.Korrelation);
          kreditrahmen.Visible = 0 == (m_DisabledSections & PUSections.Kreditrahmen);
          boxComment.Visible = 0 == (m_DisabledSections & PUSections.Comment);
        }
        // This runs on every assignment, even when the mask is unchanged, so the correlation grid
        // follows SimOptions.UIOptions.ShowKorrelation. The grid stays hidden if either the
        // Korrelation flag is set or that option is off.
        korrelationsKoeffizienten.Visible =(0 == (m_DisabledSections & PUSections.Korrelation) && SimOptions.UIOptions.ShowKorrelation);
        
      }
    }

    /// <summary>
    /// Lege Dokument fest.
    /// Typischerweise aufzurufen, nachdem die IT fertiggestellt ist.
    /// </summary>
    public void SetDocument(SchwankungenDocument doc)
    {
      m_schwdoc = doc;
      planungsunsicherheiten.SetDocument(doc);

      variableAnteile.PU = doc.PlanParameter;

      // Currency must be assigned before PU and BaseYear, because both of those setters call
      // UpdateInput, which throws when no currency is known. Its data object is built only once
      // both PU and BaseYear are non-null, so on a fresh control that happens at the BaseYear
      // assignment. Planungen must contain at least one entry.
      kreditrahmen.Currency = doc.Currency;
      kreditrahmen.PU = doc.PlanParameter;
      kreditrahmen.BaseYear = doc.Planungen[0];

      // When PlanParameter is null, the comment box is set to null and the correlation grid below
      // is left as it was.
      txtComment.Text = doc.PlanParameter?.Comment;


      if (doc.PlanParameter != null)
      {
        // Throws if the catalog configuration holds no Wirkungsdefinition.
        WirkungsDefinition wd = Central.Instance.Catalog().JAConfig().Wirkungsdefinition ?? throw new InvalidOperationException();

        // Only fluctuation definitions that are not hidden and are normal become correlation
        // columns, each keyed by its name and shown with its current label. A null schwankungen
        // list gives the grid no columns.
        var columns =
          wd.schwankungen == null
          ? new KorrelationData.Column[0]
          : wd.schwankungen
          .Where(sd => !sd.Hidden && sd.Normal)
          .Select(sd => new KorrelationData.Column(sd.name.Name, sd.CurrentLabel));

        korrelationsKoeffizienten.Korrelationen = new KorrelationData(columns, doc.PlanParameter.Korrelation);
      }
    }

    /// <summary>
    /// Bearbeitete Gruppen überschreiben ihre Dokumentteile.
    /// Typischerweise durch OK-Button-Klick aufzurufen.
    /// </summary>
    public void SaveDocument()
    {
      // Only the comment and the planungsunsicherheiten control are written back here. This needs
      // a prior SetDocument call with a document whose PlanParameter is not null.
      m_schwdoc.PlanParameter.Comment = txtComment.Text;
      planungsunsicherheiten.Save();
    }

    /// <summary>
    /// übliche Aufräumroutine
    /// </summary>
    /// <param name="disposing"></param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
  }

  /// <summary>
	/// Summary description for KreditrahmenControl
	/// </summary>
	public partial class KreditrahmenControl : System.Windows.Forms.UserControl, ICultureChanged
  {
    private System.ComponentModel.IContainer components;

    private Evdavik.Formatting.INumberConvertible<double> m_currency;
    private PlanParameter m_PU;
    private Evdavik.Properties.PropertyProvider m_jahr;
    /// <summary>
    /// Built by UpdateInput from m_PU and m_jahr, and null until both are known. Both input
    /// handlers write into it directly.
    /// </summary>
    private KreditrahmenData m_data;
    public GroupBox KRBox;
    private TableLayoutPanel tableLayoutPanel1;
    public Label maxKR;
    public Label LKreditrahmenKommentar;
    internal Label LKreditrahmen;
    public Label cur3;
    internal Label aktuelleVB;
    internal Label VKreditrahmen;
    internal Label VFremdkapital1;
    public DoubleBox MaxKreditrahmen;
    public Label maxLimiLabel;
    public DoubleBox MaxLimi;
    public Label cur1;
    internal ErrorProvider errorProvider1;

    public KreditrahmenControl()
    {
      // This call is required by the Windows.Forms Designer.
      InitializeComponent();
      ResourceCulture.Handle(this);
    }

    /// <summary>
    /// Replaces the designer label texts with texts looked up by key in the central translator. The
    /// currency labels and displayed values are not touched.
    /// </summary>
    public void OnCultureChanged()
    {
      var txt = Central.Instance.Translator();
      this.KRBox.Text = txt["JA.KR"];
      this.maxKR.Text = txt["JA.maxKR"];
      this.aktuelleVB.Text = txt["JA.aktuelleVB"];
      this.LKreditrahmen.Text = txt["JA.verfKR"];
      this.LKreditrahmenKommentar.Text = txt["JA.verfKR.comment"];
      this.maxLimiLabel.Text = txt["Kreditrahmen.SchwelleHoheLiquideMittelZurKontokorrenttilgungBenutzenNull"];
    }

    #region IT-Eingabe

    /// <summary>
    /// Wired to MaxKreditrahmen.ValueValidated in the designer file. It stores the new maximum and
    /// refreshes the available credit line, and it expects m_data to exist already.
    /// </summary>
    private void Maxkreditrahmen_ValueValidated(double newvalue)
    {
      m_data.maxkreditrahmen = newvalue;
      UpdateKreditrahmen();
    }

    public PlanParameter PU
    {
      set
      {
        // Assigning null stores null but leaves m_data and the displayed values unchanged.
        m_PU = value;
        if (value != null)
        {
          UpdateInput();
          UpdateKreditrahmen();
        }
      }
      get { return m_PU; }
    }

    public INumberConvertible<double> Currency
    {
      get { return m_currency; }
      set
      {
        // The number formats of both input boxes and both unit labels change only when a different
        // currency object is assigned.
        if (m_currency != value)
        {
          m_currency = value;
          MaxKreditrahmen.NumberFormat = m_currency;
          MaxLimi.NumberFormat = m_currency;
          this.cur1.Text = m_currency.unit();
          this.cur3.Text = m_currency.unit();
        }
      }
    }

    public Evdavik.Properties.PropertyProvider BaseYear
    {
      get { return m_jahr; }
      set
      {
        m_jahr = value;
        if (m_jahr != null)
        {
          UpdateInput();
          UpdateKreditrahmen();
        }
      }
    }

    /// <summary>
    /// Each call with PU and year both set creates a new KreditrahmenData, so values entered into
    /// the previous object are no longer referenced here. It then reloads both boxes and shows the
    /// year's "verbindlichkeitenBankenGesamt" value formatted in the currency.
    /// </summary>
    protected void UpdateInput()
    {
      if (m_currency == null)
        throw new InvalidOperationException("currency must be set first");
      if (null != m_PU && null != m_jahr)
      {
        m_data = new KreditrahmenData(m_PU, m_jahr);
        MaxKreditrahmen.DoubleValue = m_data.maxkreditrahmen;
        MaxLimi.DoubleValue = m_data.maxlimi;
        VFremdkapital1.Text = m_currency.Format(m_jahr["verbindlichkeitenBankenGesamt"]);
      }
    }

    /// <summary>
    /// Before m_data exists this does nothing. Afterwards it shows m_data.Kreditrahmen formatted
    /// with the current currency, for example right after either input handler has changed a limit.
    /// </summary>
    public void UpdateKreditrahmen()
    {
      if (null != m_data)
        VKreditrahmen.Text = m_currency.Format(m_data.Kreditrahmen);
    }

    /// <summary>
    /// Wired to MaxLimi.ValueValidated. According to its label, a threshold of 0 means liquid funds
    /// are never used for repaying the overdraft.
    /// </summary>
    private void MaxLimi_ValueValidated(double newvalue)
    {
      m_data.maxlimi = newvalue;
      UpdateKreditrahmen();
    }



    #endregion

    #region von Designer erzeugter Code
    protected override void Dispose(bool disposing)
    {
      // The components container owns errorProvider1, which the designer creates with it.
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #endregion
  }
}
