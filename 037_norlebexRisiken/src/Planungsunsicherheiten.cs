/*
 * Builds and fills a table of fluctuation settings for a SchwankungenDocument. On load, OnLoad
 * fixes the allowed parts and builds the rows once. These are an optional per-year selector, a
 * title row, one SchwankungLine per visible definition with a normal or triangular part, and
 * optionally two foreign-currency rows. SetDocument must follow the load, since UpdateData reads
 * the lines in m_setup. It supplies the document and an optional growth parameter, and UpdateData
 * then pushes the chosen period's values into every line. A suspension flag keeps updates from
 * nesting. A static EnabledParts mask, set by external switches, is shared by all instances.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;

// using Jitter;

using teldarel.data;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Money;
using Evdavik.Services;
// using Evdavik.Summary;

using norlebex.Risiken.Schwankungen;

namespace norlebex.Risiken
{
    public class Planungsunsicherheiten : UserControl, ICultureChanged
    {

        /// <summary>
        /// Read only in InitialBuildTable and UpdateData; changing it after the table is built adds
        /// or removes no rows.
        /// </summary>
        public bool Fremdwährungen { get; set; } = true;

        TableSetup m_setup;
        /// <summary>
        /// Fixed at load from UsedEnabledParts and passed to every line so all rows share the same
        /// column layout.
        /// </summary>
        protected PUParts m_parts;

        YearlyDifferentLine m_yearselectionLine;

        /// <summary>
        /// Also contained in m_setup.Lines; held separately so each can receive the uncertainty for
        /// its own balance, Saldo1 or Saldo2.
        /// </summary>
        FWSchwankungLine m_währung1;
        FWSchwankungLine m_währung2;
        /// <summary>
        /// Set once in the constructor from the template; when false no year selection line is ever
        /// created and UpdateData always uses period 0.
        /// </summary>
        protected readonly bool YearlyDifferentPossible;

        /// <summary>
        /// Static, so a switch flipped for one instance affects every control that loads
        /// afterwards.
        /// </summary>
        public static PUParts EnabledParts { get; private set; } = PUParts.Normal | PUParts.Dreieck | PUParts.Prozess | PUParts.Begrenzung;

        protected readonly ChartInToolTip m_toolTip;

        /// <summary>
        /// Document member key; SetDocument reads the growth parameter only when the document
        /// contains it.
        /// </summary>
        public static readonly DocMbr<WachstumsParameter> WACHSTUM = "VC.WACHSTUM";

        #region Konstruktor

        public Planungsunsicherheiten()
        {
            InitializeComponent();

            YearlyDifferentPossible = Gouvernour.Template.HasMember(Evdavik.Aggr.Basics.JPU.Name);

            // Needs components, which InitializeComponent creates, so this line must stay after
            // that call.
            m_toolTip = new ChartInToolTip(components);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // The catalog and table are read only at runtime; in the designer the control keeps
            // its placeholder layout.
            if (!DesignMode)
            {
                {
                    m_parts = UsedEnabledParts();
                    InitialBuildTable();
                }
            }
        }

        /// <summary>
        /// Schaut im Katatog nach JA einstellungen welche Schwankungen dann die möglichen Parts sind die vorhanden sind
        /// </summary>
        public static PUParts UsedEnabledParts()
        {
            var wd = Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Evdavik.Central.Instance)).Wirkungsdefinition;
            // Combines the parts of all visible definitions and keeps only those also enabled.
            // E.g. visible definitions with Normal and Normal|Prozess give Normal|Prozess, and
            // with the default mask the result is Normal|Prozess. With no visible definitions the
            // result is None.
            PUParts maxParts = PUParts.None;
            foreach (SchwankungsDefinition si in wd.schwankungen)
            {
                if (!si.Hidden)
                {
                    maxParts |= si.Parts;
                }
            }
            return EnabledParts & maxParts;
        }


        static void SetFlag(PUParts part, bool state)
        {
            if (state)
            {
                EnabledParts |= part;
            }
            else
            {
                // Clearing uses the complement, so only the given bit is removed and all other
                // enabled parts stay as they are.
                EnabledParts &= ~part;
            }
        }

        [ExternalSwitch("Normalverteilung Zulassen")]
        public static bool EnableNormal
        {
            get { return EnabledParts.HasFlag(PUParts.Normal); }
            set
            {
                SetFlag(PUParts.Normal, value);
            }
        }

        [ExternalSwitch("Dreieckverteilung Zulassen")]
        public static bool EnableDreieck
        {
            get { return EnabledParts.HasFlag(PUParts.Dreieck); }
            set
            {
                SetFlag(PUParts.Dreieck, value);
            }
        }

        [ExternalSwitch("Prozess Zulassen")]
        public static bool EnableProcess
        {
            get { return EnabledParts.HasFlag(PUParts.Prozess); }
            set
            {
                SetFlag(PUParts.Prozess, value);
            }
        }

        [ExternalSwitch("Begrenzung Zulassen")]
        public static bool EnableBegrenzung
        {
            get { return EnabledParts.HasFlag(PUParts.Begrenzung); }
            set
            {
                SetFlag(PUParts.Begrenzung, value);
            }
        }

        #endregion

        #region Einmalige Table Erstellung

        void InitialBuildTable()
        {
            this.SuspendLayout();
            tableLayoutPanel1.SuspendLayout();
            // Discards the designer's single fixed-width column and any rows, so DefineColumns and
            // the lines define the whole grid from scratch.
            tableLayoutPanel1.Controls.Clear();
            tableLayoutPanel1.ColumnStyles.Clear();
            tableLayoutPanel1.RowStyles.Clear();
            tableLayoutPanel1.ColumnCount = 0;
            tableLayoutPanel1.RowCount = 0;

            SchwankungTitleLine.DefineColumns(tableLayoutPanel1, m_parts);

            m_setup = new TableSetup(tableLayoutPanel1);

            // The null check keeps a rebuilt table from getting a second year line and a second
            // DataChanged subscription.
            if (YearlyDifferentPossible && m_yearselectionLine == null)
            {
                m_yearselectionLine = new YearlyDifferentLine(tableLayoutPanel1);
                m_yearselectionLine.DataChanged += YearSelectionLine_DataChanged;
                m_setup.Add(m_yearselectionLine);
            }

            m_setup.Add(new SchwankungTitleLine(m_parts, tableLayoutPanel1, errorProvider1));
            { 
                var schwankungen = _AggrServicesExtension.JAConfig(_CentralServices.Catalog(Evdavik.Central.Instance)).Wirkungsdefinition.schwankungen;
                
                foreach (SchwankungsDefinition sd in schwankungen)
                {
                    if (!sd.Hidden)
                    {
                        // Only definitions with a normal or triangular part get a row; a
                        // definition that is neither, even if visible, is left out of the table.
                        if (sd.Normal || sd.Dreieck)
                        {
                            m_setup.Add(new SchwankungLine(sd, m_parts, tableLayoutPanel1, errorProvider1, m_toolTip));
                        }
                    }
                }
            }

            // Registered only after m_setup holds the SchwankungLines, because OnCultureChanged
            // iterates m_setup.Lines.
            ResourceCulture.Handle(this);

            if (Fremdwährungen)
            {
                m_setup.Add(new FremdwährungTitleLine(m_parts, tableLayoutPanel1));
                m_setup.Add(m_währung1 = new FWSchwankungLine("Fremdwährung 1", m_parts, tableLayoutPanel1, errorProvider1, m_toolTip));
                m_setup.Add(m_währung2 = new FWSchwankungLine("Fremdwährung 2", m_parts, tableLayoutPanel1, errorProvider1, m_toolTip));
            }

            // The row count is taken from the row styles the lines added, so the grid has exactly
            // one row per added style.
            tableLayoutPanel1.RowCount = tableLayoutPanel1.RowStyles.Count;
            tableLayoutPanel1.ResumeLayout();
            this.ResumeLayout();
        }

        void YearSelectionLine_DataChanged()
        {
            // Stores the user's choice in the document before UpdateData, which reads the year
            // line to pick the period.
            m_doc.YearlyDifferent = m_yearselectionLine.YearlyDifferent;
            UpdateData();
        }

        #endregion

        #region Culture changes


        public void OnCultureChanged()
        {
            foreach (var line in m_setup.Lines.OfType<SchwankungLine>())
            {
                line.OnCultureChanged();
            }

            var translator = _CentralServices.Translator(Central.Instance);
            LStandardschwankungen.Text = translator["JA.Schwankungen"];
        }

        #endregion

        public void SuspendUpdate()
        {
            // While suspended, UpdateData does nothing; ResumeUpdate clears the flag and runs one
            // update at once.
            m_updateSuspended = true;
        }

        public void ResumeUpdate()
        {
            m_updateSuspended=false;
            UpdateData();
        }

        protected void UpdateData()
        {
            if(m_doc!=null && !m_updateSuspended) {
                try { 
                    // Set for the duration so that line events raised while values are pushed
                    // cannot re-enter UpdateData; the finally block clears it even if an update
                    // throws.
                    m_updateSuspended = true;
                    

                    // Uses the selected year only when per-year values are on and a year is
                    // chosen; e.g. SelectedPlanjahr 2 gives period 2, and -1 falls back to 0.
                    if (m_yearselectionLine != null && m_yearselectionLine.YearlyDifferent && m_yearselectionLine.SelectedPlanjahr >= 0)
                    {
                        SetPeriod(m_yearselectionLine.SelectedPlanjahr);
                    }
                    else
                    {
                        SetPeriod(0);
                    }
                    
                    // Fremdwährungen
                    if (Fremdwährungen && m_währung1 != null && m_währung2 != null)
                    { 
                        // Start values come from the first planning year for every currency row,
                        // and UpdateAbsolutwerte runs only after both rows hold their start and
                        // uncertainties.
                        foreach (var fw in m_setup.Lines.OfType<FWSchwankungLine>())
                        {
                            fw.SetStart(m_doc.Currency, m_doc.Planungen[0]);
                        }

                        PlanParameter p = m_doc.PlanParameter;
                        m_währung1.Unsicherheiten = new Stationary(new FWPlanungsunsicherheit(p.Saldo1), m_currentPeriod);
                        m_währung2.Unsicherheiten = new Stationary(new FWPlanungsunsicherheit(p.Saldo2), m_currentPeriod);

                        foreach (var fw in m_setup.Lines.OfType<FWSchwankungLine>())
                        {
                            fw.UpdateAbsolutwerte();
                        }
                    }
                }
                finally
                {
                    m_updateSuspended = false;
                }
            }
        }

        protected void SetPeriod(int period)
        {
            // Stored so that Save and the foreign-currency rows use the same period as the
            // standard rows.
            m_currentPeriod = period;

            // Anzahl der im Ext-Planungsvektor vorhandenen Jahre.
            int extlen = m_doc.Planungen.Length;

            WachstumsGenerator wachstum = null;
            if (m_wachstumsParameter != null)
            {
                // The growth phase extends the horizon by twice LaengePhase1. E.g. 5 plannings and
                // LaengePhase1 3 give extlen 11 and a last argument of 6; without growth
                // parameters they are 5 and 0.
                extlen += m_wachstumsParameter.LaengePhase1 * 2;
                wachstum = new WachstumsGenerator(m_wachstumsParameter, m_doc.Planungen.Last());
            }

            // The reference year is indexed directly, so period must lie within 0 to
            // Planungen.Length - 1.
            var bezPlanjahr = m_doc.Planungen[period];

            // Standardschwankungen
            foreach (var stdsch in m_setup.Lines.OfType<SchwankungLine>())
            {
                // Each row fetches its uncertainties by its own Name for the given period, so row
                // names must match the document's definition names.
                stdsch.Unsicherheiten = m_doc.PlanungsunsicherheitenI(stdsch.Name, period, m_doc.Planungen.Length, true);

                stdsch.SetBaseYear(bezPlanjahr, m_doc.Currency, m_doc.Planungen, wachstum, extlen, m_wachstumsParameter ?.LaengePhase1 * 2 ?? 0);
            }
        }

        public void Save()
        {
            foreach (SchwankungsDefinition std in m_doc.Schwankungen)
            {
                // Writes back the current uncertainty of every document definition for the current
                // period only; other periods are not touched.
                m_doc.SafePlanungsunsicherheitenPerPeriod(m_currentPeriod, m_doc.PlanungsunsicherheitenI(std.name, m_currentPeriod, m_doc.Planungen.Length, true).Current);
            }
        }

        /// <summary>
        /// Null until SetDocument is called; UpdateData does nothing while it is null.
        /// </summary>
        SchwankungenDocument m_doc;

        /// <summary>
        /// Null when the document has no WACHSTUM member; SetPeriod then uses no growth generator
        /// and no extension.
        /// </summary>
        WachstumsParameter m_wachstumsParameter;

        int m_currentPeriod;

        bool m_updateSuspended;

        #region Bezugsdaten von der Umgebung abrufen

        /// <summary>
        /// Im ProzessPlanungsDokument wird das zum Dokument gehörige SchwankungenDocument gesetzt.
        /// </summary>
        public void SetDocument(Evdavik.Aggr.SchwankungenDocument schw)
        {
            // Updates stay off while the document, year line and growth parameter change, so any
            // DataChanged raised meanwhile cannot update with half-replaced state; ResumeUpdate
            // then runs one update with everything set.
            SuspendUpdate();

            m_doc = schw;

            if (m_yearselectionLine != null)
            {
                m_yearselectionLine.SetDocument(schw);
            }

            if (m_doc.Document.Member.ContainsKey(WACHSTUM))
            {
                m_wachstumsParameter = m_doc.Document.Get<WachstumsParameter>(WACHSTUM);
            }
            else
            {
                // Reset explicitly so a growth parameter from a previous document does not carry
                // over.
                m_wachstumsParameter = null;
            }

            ResumeUpdate();
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                // The container owns errorProvider1, which InitializeComponent created with it.
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Designer generierter Code

        /// <summary>
        /// Designer layout; the fixed first column and the sizes here are replaced at runtime by
        /// InitialBuildTable.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.LStandardschwankungen = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.LStandardschwankungen.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // LStandardschwankungen
            // 
            this.LStandardschwankungen.AutoSize = true;
            this.LStandardschwankungen.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.LStandardschwankungen.BackColor = System.Drawing.Color.Transparent;
            this.LStandardschwankungen.Controls.Add(this.tableLayoutPanel1);
            this.LStandardschwankungen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.LStandardschwankungen.Location = new System.Drawing.Point(0, 0);
            this.LStandardschwankungen.Name = "LStandardschwankungen";
            this.LStandardschwankungen.Size = new System.Drawing.Size(26, 19);
            this.LStandardschwankungen.TabIndex = 2;
            this.LStandardschwankungen.TabStop = false;
            this.LStandardschwankungen.Text = "Schwankungen (Standardabweichungen)";
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 16);
            this.tableLayoutPanel1.Margin = new System.Windows.Forms.Padding(1);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.Size = new System.Drawing.Size(20, 0);
            this.tableLayoutPanel1.TabIndex = 49;
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // Planungsunsicherheiten
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.LStandardschwankungen);
            this.DoubleBuffered = true;
            this.Name = "Planungsunsicherheiten";
            this.Size = new System.Drawing.Size(26, 19);
            this.LStandardschwankungen.ResumeLayout(false);
            this.LStandardschwankungen.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private IContainer components;
        public GroupBox LStandardschwankungen;
        private TableLayoutPanel tableLayoutPanel1;
        private ErrorProvider errorProvider1;

        #endregion
    }
}
