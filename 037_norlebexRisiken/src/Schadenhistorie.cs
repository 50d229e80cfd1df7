/*
 * Shows a list of damage events in a grid and keeps a statistics table below it with the count,
 * sum, average, minimum and maximum of gross and net amounts. The grid is bound through
 * schadensereignisBindingSource, and its risk and insurance combo columns read from two lists that
 * the constructor binds and SetReference later refills. The caller assigns Ereignisse, which
 * recomputes the statistics at once, and calls SetReference, which fills the combo lists and
 * restores saved column widths. After that, each validated cell recomputes the statistics and each
 * width change is written back to the settings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Commands; // UserSettings
using UserSettings = Evdavik.Commands.UserSettings;
// using Evdavik.Telerik.UI;

namespace norlebex.Risiken
{
    /// <summary>
    /// Control zum Bearbeiten der Schadenshistorie
    /// </summary>
    public partial class Schadenhistorie : UserControl
    {
        /// <summary>
        /// Statistics rows are looked up by string key. Value index 0 is the gross column and 1 is
        /// the net column, in both SetupStatistics and UpdateStatistics.
        /// </summary>
        private Kennzahlen m_kennzahlen;
        /// <summary>
        /// Stays null until SetReference is given settings. While it is null, column widths are
        /// neither restored nor saved.
        /// </summary>
        private UserSettings m_settings;

        /// <summary>
        /// Initialisiert ein neues Objekt vom Typ <see cref="Schadenhistorie"/>
        /// </summary>
        public Schadenhistorie()
        {
            InitializeComponent();

            // These list instances are bound as combo data sources right below. SetReference
            // clears and refills the same objects instead of replacing them, so the columns keep
            // seeing them.
            m_risiken = new List<teldarel.data.Risiko>();
            m_versicherungen = new List<teldarel.data.Versicherung>();

            // Each cell stores the Risiko's id and shows its titel. The insurance column below
            // works the same way with vid and police.
            risikoColumn.DataSource = m_risiken;
            risikoColumn.DisplayMember = "titel";
            risikoColumn.ValueMember = "id";

            versicherungColumn.DataSource = m_versicherungen;
            versicherungColumn.DisplayMember = "police";
            versicherungColumn.ValueMember = "vid";

            // Replaces the designer's fixed German header texts with localized ones, looked up
            // under "Sch." keys.
            var localizer = Evdavik.Services._CentralServices.Translator(Central.Instance);

            // Definiere die Statistiktabelle
            Font titleFont = new Font("Verdana", 10f);
            // Every row must be added before SetupStatistics runs, because it creates one layout
            // row per entry and takes the controls from this collection.
            m_kennzahlen = new Kennzahlen();
            m_kennzahlen.Add(new Kennzahl("TITEL", String.Empty, 2, titleFont));
            m_kennzahlen.Add(new Kennzahl("COUNT", localizer["Sch.Anzahl"], 2, titleFont)); // Anzahl
            m_kennzahlen.Add(new Kennzahl("SUM", localizer["Sch.Summe"], 2, titleFont)); // Summe
            m_kennzahlen.Add(new Kennzahl("AVG", localizer["Sch.Durchschnitt"], 2, titleFont)); // Durchschnitt
            m_kennzahlen.Add(new Kennzahl("MIN", localizer["Sch.Minimum"], 2, titleFont)); // Minimum
            m_kennzahlen.Add(new Kennzahl("MAX", localizer["Sch.Maximum"], 2, titleFont)); // Maximum
            // erst wenn die Statisktik fertig ist dann wird Setupt
            SetupStatistics();

            // Anzeigetexte setzen
            this.datumColumn.HeaderText = localizer["Sch.Datum"]; // "Datum";
            this.Enddatum.HeaderText = localizer["Sch.Enddatum"]; // "Enddatum";
            this.Schadensnummer.HeaderText = localizer["Sch.Schaden-Nummer"]; // "Schaden-Nr";
            this.bezeichnungColumn.HeaderText = localizer["Sch.Bezeichnung"]; // "Bezeichnung";
            this.Ort.HeaderText = localizer["Sch.Ort"]; // "Ort";
            this.Drittschaden.HeaderText = localizer["Sch.Drittschaden"]; // "Drittschaden";
            this.Closed.HeaderText = localizer["Sch.Geschlossen"]; // "Geschlossen";
            this.Erfahrung.HeaderText = localizer["Sch.Erfahrung"]; // "Erfahrung";
            this.bruttoColumn.HeaderText = localizer["Sch.Bruttoschaden"]; // "Bruttoschaden";
            this.nettoColumn.HeaderText= localizer["Sch.Nettoschaden"]; // "Nettoschaden";
            this.risikoColumn.HeaderText = localizer["Sch.Risiko"]; // "Risiko";
            this.versicherungColumn.HeaderText = localizer["Sch.Versicherung"]; // "Versicherung";
            this.commentColumn.HeaderText = localizer["Sch.Kommentar"]; // "Kommentar";

            this.Beschreibung.HeaderText = localizer["Sch.Beschreibung"]; // "Beschreibung";
            this.Ursache.HeaderText = localizer["Sch.Ursache"]; // "Ursache";
            this.Experience.HeaderText = localizer["Sch.Experience"]; // "Experience";
            // Subscribed here rather than in the designer. It fires for every width change,
            // including the ones SetReference makes.
            dataGridView1.ColumnWidthChanged += new DataGridViewColumnEventHandler(dataGridView1_ColumnWidthChanged);
        }

        private void dataGridView1_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (m_settings != null)
            {
                // The key comes from the column Name, e.g. "IXNEZO.SH.bruttoColumn". Renaming a
                // column loses its saved width.
                m_settings.SetValue(Prefix + e.Column.Name, e.Column.Width);
            }
        }

        /// <summary>
        /// Ruft die Liste der Vorfälle ab oder legt diese fest
        /// </summary>
        public BindingList<teldarel.data.Schadensereignis> Ereignisse
        {
            // Reads the list back from the binding source. It relies on a BindingList having been
            // assigned, and UpdateStatistics depends on this getter.
            get { return (BindingList<teldarel.data.Schadensereignis>)schadensereignisBindingSource.DataSource; }
            // Recomputes at once so the table matches the newly assigned list.
            set { schadensereignisBindingSource.DataSource = value; UpdateStatistics(); }
        }

        /// <summary>
        /// Returns the UserSettings prefix of this control.
        /// </summary>
        /// <value>
        /// The prefix.
        /// </value>
        string Prefix
        {
            // Combined with a column Name to form the settings key for that column's width.
            get { return "IXNEZO.SH."; }
        }

        readonly List<teldarel.data.Risiko> m_risiken;
        readonly List<teldarel.data.Versicherung> m_versicherungen;

        /// <summary>
        /// Setzt die Referenzen auf das Risikoinventar und die Versicherungen
        /// </summary>
        /// <param name="ri">Das Risikoinventar</param>
        /// <param name="vers">Die Liste der Versicherungen</param>
        /// <param name="settings">UserSettings</param>
        public void SetReference(teldarel.data.Risikoinventar ri, teldarel.data.Versicherungen vers, UserSettings settings)
        {
            var localizer = Evdavik.Services._CentralServices.Translator(Central.Instance);

            // Setze den Inhalt für die Risikoauswahl

            m_risiken.Clear();
            // Puts a placeholder entry first so a row can be left without a risk. The inventory's
            // risks follow it.
            var r = new teldarel.data.Risiko();
            r.id = String.Empty;
            r.titel = localizer["Sch.ohne"]; // "(ohne)";
            m_risiken.Add(r);
            m_risiken.AddRange(ri.Risiken);

            m_versicherungen.Clear();
            // Placeholder insurance with vid 0, listed before the real policies.
            var v = new teldarel.data.Versicherung();
            v.vid = 0;
            v.police = localizer["Sch.ohne"]; // "(ohne)";
            m_versicherungen.Add(v);
            m_versicherungen.AddRange(vers.items);

            // Setze die Referenzen
            m_settings = settings;
            if (m_settings != null)
            {
                for (int i = 0; i < dataGridView1.Columns.Count; i++)
                {
                    // The current width is passed as the default, so a column with no saved value
                    // keeps its designer width. Setting Width raises ColumnWidthChanged, and
                    // because m_settings is already assigned, each width is written straight back
                    // under the same key.
                    dataGridView1.Columns[i].Width = settings.GetValue(Prefix + dataGridView1.Columns[i].Name, dataGridView1.Columns[i].Width);
                }
            }
        }

        /// <summary>
        /// Only the amount and start-date columns are parsed here. Enddatum and the other columns
        /// use the grid's default parsing.
        /// </summary>
        void dataGridView1_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            if (e.ColumnIndex == bruttoColumn.Index || e.ColumnIndex == nettoColumn.Index)
            {
                double value;
                // Parsing uses the current culture, so under a German culture "1.234,5" becomes
                // 1234.5. If TryParse fails, the original text stays in e.Value, but
                // ParsingApplied is still set.
                if (Double.TryParse((string)e.Value, out value))
                {
                    e.Value = value;
                }
                e.ParsingApplied = true;
            }

            if (e.ColumnIndex == datumColumn.Index)
            {
                DateTime value;
                if (DateTime.TryParse((string)e.Value, out value))
                {
                    e.Value = value;
                }
                e.ParsingApplied = true;
            }
        }

        /// <summary>
        /// Statistic-Table aufbauen
        /// </summary>
        void SetupStatistics()
        {
            // Throws away the designer layout of two 50% rows and builds one AutoSize row per
            // entry, with three AutoSize columns.
            StatisticsTable.Controls.Clear();
            StatisticsTable.RowStyles.Clear();
            StatisticsTable.ColumnStyles.Clear();
            StatisticsTable.ColumnCount = 3;

            for (int i = 0; i < m_kennzahlen.Count; i++)
            {
                StatisticsTable.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            }
            for (int i = 0; i < 3; i++)
            {
                StatisticsTable.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            }

            StatisticsTable.Controls.AddRange(m_kennzahlen.ControlCollection());

            var localizer = Evdavik.Services._CentralServices.Translator(Central.Instance);
            // The TITEL row holds the column headings, using the same 0 = gross and 1 = net order
            // as the computed values.
            m_kennzahlen.SetValuetext("TITEL", 0, localizer["Sch.Bruttoschaden"]);   // "Bruttoschaden");
            m_kennzahlen.SetValuetext("TITEL", 1, localizer["Sch.Nettoschaden"]);    // "Nettoschaden");
        }

        /// <summary>
        /// Statistic-Table updaten
        /// </summary>
        void UpdateStatistics()
        {
            double sumNetto, sumBrutto;
            double minNetto, minBrutto, maxNetto, maxBrutto;

            sumNetto = 0.0;
            sumBrutto = 0.0;
            // Minimum starts at MaxValue and maximum at MinValue, so the first event replaces
            // both.
            minNetto = double.MaxValue;
            maxNetto = double.MinValue;
            minBrutto = double.MaxValue;
            maxBrutto = double.MinValue;
            if (Ereignisse.Count == 0)
            {
                // With no events, every value is set to 0 so the table does not show MaxValue or
                // MinValue.
                maxNetto = 0;
                maxBrutto = 0;
                minNetto = 0;
                minBrutto = 0;
            }
            else
            {
                foreach (teldarel.data.Schadensereignis ereignis in Ereignisse)
                {
                    // Example: net amounts 100 and 300 give a sum of 400, a minimum of 100, a
                    // maximum of 300 and an average of 200.
                    sumNetto += ereignis.Netto;
                    sumBrutto += ereignis.Brutto;
                    maxNetto = Math.Max(maxNetto, ereignis.Netto);
                    maxBrutto = Math.Max(maxBrutto, ereignis.Brutto);
                    minNetto = Math.Min(minNetto, ereignis.Netto);
                    minBrutto = Math.Min(minBrutto, ereignis.Brutto);
                }
            }

            int count = Ereignisse.Count;
            m_kennzahlen.SetValuetext("COUNT", 0, Ereignisse.Count.ToString());
            m_kennzahlen.SetValuetext("COUNT", 1, Ereignisse.Count.ToString());
            // "#,##0" rounds to whole units with group separators. For example, 1234.6 shows as
            // "1,235" under an en-US culture.
            m_kennzahlen.SetValuetext("SUM", 0, sumBrutto.ToString("#,##0"));
            m_kennzahlen.SetValuetext("SUM", 1, sumNetto.ToString("#,##0"));
            // The average is guarded against a count of 0, which would otherwise divide by zero.
            m_kennzahlen.SetValuetext("AVG", 0, (count == 0 ? 0.0 : sumBrutto / count).ToString("#,##0"));
            m_kennzahlen.SetValuetext("AVG", 1, (count == 0 ? 0.0 : sumNetto / count).ToString("#,##0"));
            m_kennzahlen.SetValuetext("MIN", 0, minBrutto.ToString("#,##0"));
            m_kennzahlen.SetValuetext("MIN", 1, minNetto.ToString("#,##0"));
            m_kennzahlen.SetValuetext("MAX", 0, maxBrutto.ToString("#,##0"));
            m_kennzahlen.SetValuetext("MAX", 1, maxNetto.ToString("#,##0"));
        }

        private void dataGridView1_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            // Runs after every validated cell, even if nothing changed, so all totals are rebuilt
            // from the whole list.
            UpdateStatistics();
        }

        private void dataGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Hides the grid's error dialog and discards the edit, so the cell returns to its
            // previous value.
            e.Cancel = true;
            e.ThrowException = false;
            dataGridView1.CancelEdit();
        }

        private void dataGridView1_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            // New rows start with today's date, at midnight, for both the start and the end date.
            e.Row.Cells[this.datumColumn.Index].Value = DateTime.Today;
            e.Row.Cells[this.Enddatum.Index].Value = DateTime.Today;
        }
    }
}
