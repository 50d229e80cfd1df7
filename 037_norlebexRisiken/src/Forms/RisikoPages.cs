using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.Risiken.Forms
{
    /// <summary>The tabs over the pages of a risk; a click on a tab raises the items' TabItemClick.</summary>
    public class ColoredTabControl : Control
    {
        private TabItems m_items;
        private int m_cursel;

        public ColoredTabControl() { DoubleBuffered = true; Height = 20; }

        public TabItems TabItems { get => m_items; set { m_items = value; Invalidate(); } }
        public int CurSel { get => m_cursel; set { m_cursel = value; Invalidate(); } }

        private Rectangle TabRect(Graphics g, int index)
        {
            int x = 0;
            for (int i = 0; i < index; i++) x += (int)g.MeasureString(m_items[i].Text, Font).Width + 16;
            return new Rectangle(x, 0, (int)g.MeasureString(m_items[index].Text, Font).Width + 16, Height - 1);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (m_items == null) return;
            for (int i = 0; i < m_items.Count; i++)
            {
                var r = TabRect(e.Graphics, i);
                e.Graphics.FillRectangle(i == m_cursel ? Brushes.SteelBlue : Brushes.LightSteelBlue, r);
                e.Graphics.DrawRectangle(Pens.White, r);
                TextRenderer.DrawText(e.Graphics, m_items[i].Text, Font, r, i == m_cursel ? Color.White : Color.Black, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (m_items == null) return;
            using (var g = CreateGraphics())
                for (int i = 0; i < m_items.Count; i++)
                    if (TabRect(g, i).Contains(e.Location)) { CurSel = i; m_items.OnTabItemClick(m_items[i]); return; }
        }
    }

    /// <summary>Common frame of the pages of one risk: its tabs on top, a grid below.</summary>
    public abstract class RisikoPage : UserControl
    {
        protected readonly ColoredTabControl m_tabs = new ColoredTabControl { Dock = DockStyle.Top, Visible = false };
        protected readonly Label m_info = new Label { Dock = DockStyle.Top, AutoSize = false, Height = 40 };
        protected readonly DataGridView m_grid = new Evdavik.BaseCtrl.NewRowGrid { Dock = DockStyle.Fill, AllowUserToAddRows = true, AllowUserToDeleteRows = true, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
        protected Risiko m_risiko;
        protected IDocument m_document;

        protected RisikoPage()
        {
            Controls.Add(m_grid);
            Controls.Add(m_info);
            Controls.Add(m_tabs);
            // Input a column can't take is refused with a message and the cell's value restored: no cell stays
            // in edit mode (Mono shows nothing and keeps it, and the next Bind's Columns.Clear then fails).
            m_grid.DataError += (s, e) =>
            {
                Evdavik.Central.Instance.Console()?.Prompt(string.Format(Evdavik.Central.Instance.Translator()["Risiko.UngueltigeEingabe"], m_grid.Columns[e.ColumnIndex].HeaderText), Evdavik.ConsoleCategory.Error);
                m_grid.CancelEdit();
            };
        }

        public Risiko Risiko => m_risiko;
        public DataGridView Grid => m_grid;

        public void SetTabItems(TabItems items, int cursel)
        {
            m_tabs.TabItems = items;
            m_tabs.CurSel = cursel;
            m_tabs.Visible = items != null && items.Count > 0;
        }

        public virtual void SetDocument(IDocument doc) => m_document = doc;
        public void OnSetDocument(IDocument doc) => SetDocument(doc);

        /// <summary>Shows a list of the risk; the grid edits its items directly.</summary>
        protected void Bind<T>(System.Collections.Generic.List<T> list, params (string member, string header)[] columns)
        {
            m_grid.AutoGenerateColumns = false;
            m_grid.Columns.Clear();
            foreach (var c in columns) m_grid.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = c.member, HeaderText = c.header, Name = c.member });
            m_grid.DataSource = list == null ? null : new System.ComponentModel.BindingList<T>(list);
        }
    }

    /// <summary>
    /// Assessment of a risk: its loss scenarios (description, yearly probability, loss amount) and
    /// the resulting expected loss, high-loss value and relevance.
    /// </summary>
    public class RisikoBewertung : RisikoPage
    {
        protected INumberConvertible<double> m_currency;
        protected IRisikoRelevanz m_bewertung;
        /// <summary>The loss distribution of the current scenario: a fixed amount is typed in, any distribution set on its button's drop-down.</summary>
        protected readonly Evdavik.Distribution.CabinetTextControl m_damage = new Evdavik.Distribution.CabinetTextControl { Dock = DockStyle.Bottom };
        /// <summary>The risk's simulated losses: mean, maximum loss at the level and histogram (given with the document's currency).</summary>
        public MikroSimulationControl Mikro { get; private set; }
        /// <summary>The text typed into the cell being edited, as validated (Mono's new row gives its cell no value at CellEndEdit).</summary>
        private string m_typed;

        public RisikoBewertung()
        {
            m_grid.CellValidating += (s, e) => m_typed = m_grid.IsCurrentCellInEditMode ? Convert.ToString(e.FormattedValue) : null;
            m_grid.CellEndEdit += OnCellEndEdit;
            m_grid.CellFormatting += OnCellFormatting;
            Controls.Add(m_damage);
            m_grid.CurrentCellChanged += (s, e) => SetDamage((m_grid.CurrentRow?.DataBoundItem as Schaden)?.Damage);
        }

        private void SetDamage(Evdavik.Distribution.Cabinet damage)
        {
            if (m_damage.Cabinet != null) m_damage.Cabinet.PropertyChanged -= OnDamageChanged;
            m_damage.Cabinet = damage;
            if (damage != null) damage.PropertyChanged += OnDamageChanged;
        }

        /// <summary>Figures and the micro-simulation are drawn from the distribution only when its parameters are valid (a triangle being typed in may not yet be).</summary>
        private void OnDamageChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            m_grid.Invalidate();
            if (!string.IsNullOrEmpty(((Evdavik.Distribution.Cabinet)sender).PickedIllustration.Validate())) return;
            ShowKennzahlen();
            Mikro?.SetRisiko(m_risiko, m_currency);
        }

        /// <summary>Shows the positions the risk acts on.</summary>
        public bool MitRisikowirkung { get; set; }
        /// <summary>Shows the simulation options (scenario handling).</summary>
        public bool MitOptionen { get; set; }

        public void SetRisiko(Risiko risiko, INumberConvertible<double> currency, IRisikoRelevanz bewertung, bool mitRisikowirkung)
        {
            MitRisikowirkung = mitRisikowirkung;
            m_risiko = risiko;
            m_currency = currency;
            m_bewertung = bewertung;
            m_damage.NumberFormatCluster = currency == null ? null : new teldarel.common.GenericFormatCluster(currency);
            Bind(risiko?.schaeden, ("beschreibung", "Szenario"), ("haeufigkeit", "Wahrscheinlichkeit p.a."));
            // The loss amount (a field of the scenario) is an unbound column: shown in
            // CellFormatting, taken as fixed amount in CellEndEdit.
            m_grid.Columns.Add(new DataGridViewTextBoxColumn { Name = "Damage", HeaderText = "Schaden" });
            ShowKennzahlen();
            if (currency == null) return;
            if (Mikro == null) Controls.Add(Mikro = new MikroSimulationControl { Dock = DockStyle.Right });
            Mikro.SetRisiko(risiko, currency);
        }

        private void OnCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || m_grid.Columns[e.ColumnIndex].Name != "Damage" || !(m_grid.Rows[e.RowIndex].DataBoundItem is Schaden s)) return;
            if (m_grid.IsCurrentCellInEditMode && m_grid.CurrentCell.RowIndex == e.RowIndex && m_grid.CurrentCell.ColumnIndex == e.ColumnIndex) return;
            var c = s.Damage;
            e.Value = c == null || Evdavik.Distribution.CabinetExtension.IsNullOrEmpty(c) ? "" : c.IsFix ? Fmt(c.FixedValue) : m_currency == null ? c.ToString() : s.VerteilungsParameter.Description(m_currency);
            e.FormattingApplied = true;
        }

        private void OnCellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && m_grid.Columns[e.ColumnIndex].Name == "Damage" && m_grid.Rows[e.RowIndex].DataBoundItem is Schaden s)
            {
                var text = m_typed;
                double v;
                if (m_currency != null ? TryParse(text, out v) : double.TryParse(text, out v))
                {
                    if (s.Damage == null) s.Damage = new Evdavik.Distribution.Cabinet();
                    s.Damage.FixedValue = v;
                }
                m_grid[e.ColumnIndex, e.RowIndex].Value = null;
            }
            m_typed = null;
            ShowKennzahlen();
        }

        private bool TryParse(string text, out double v)
        {
            try { v = m_currency.Parse(text, true); return true; } catch (Exception) { v = 0; return false; }
        }

        protected void ShowKennzahlen()
        {
            if (m_risiko == null) { m_info.Text = ""; return; }
            var l = new RisikoLegende(0, m_risiko, null, RisikoOptions.Current.hswniveau);
            string rel = "";
            if (m_bewertung != null)
            {
                var r = m_bewertung.WertBerechnetToRelevanz(l.hsw);
                rel = r.IsValid5 ? ", Relevanz " + r.Value : "";
            }
            m_info.Text = string.Format("Erwartungswert {0}, Höchstschaden {1}{2}", Fmt(l.ew), Fmt(l.hsw), rel);
        }

        protected string Fmt(double v) => m_currency?.Format(v) ?? v.ToString("N0");
    }

    /// <summary>The assessment page of the four-step relevance scale.</summary>
    public class RisikoBewertung4 : RisikoBewertung
    {
        public void SetRisiko(Risiko risiko, INumberConvertible<double> currency, IRisikoRelevanz bewertung) => SetRisiko(risiko, currency, bewertung, MitRisikowirkung);
    }

    /// <summary>The risk on one page: its assessment and its attachments.</summary>
    public class RisikoCompact : RisikoBewertung
    {
        public readonly Evdavik.Attachments.AttachmentControl AttachmentControl1 = new Evdavik.Attachments.AttachmentControl { Dock = DockStyle.Bottom, Height = 60 };

        public RisikoCompact() { Controls.Add(AttachmentControl1); }

        public void SetRisiko(Risiko risiko, INumberConvertible<double> currency, IRisikoRelevanz bewertung) => SetRisiko(risiko, currency, bewertung, MitRisikowirkung);
    }

    /// <summary>Monitoring of a risk: review cycle, measure and its history of reviews.</summary>
    public class RisikoUeberwachung : RisikoPage
    {
        /// <summary>The review cycle (days) and the last review: the risk's zyklus and last, written as the control reports them.</summary>
        public readonly MonitoringCycle Zyklus = new MonitoringCycle { Dock = DockStyle.Top };

        public RisikoUeberwachung()
        {
            Controls.Add(Zyklus);
            Controls.SetChildIndex(Zyklus, 1); // below the tabs and the info line, above the grid
            Zyklus.PropertyChanged += (s, e) =>
            {
                if (m_risiko == null) return;
                if (e.PropertyName == nameof(MonitoringCycle.Zyklus)) m_risiko.zyklus = Zyklus.Zyklus; else m_risiko.last = Zyklus.Date;
                ShowInfo();
            };
        }

        public void SetDocument(IDocument doc, Risiko risiko)
        {
            SetDocument(doc);
            m_risiko = risiko;
            if (risiko != null && risiko.histories == null) risiko.histories = new System.ComponentModel.BindingList<RisikoHistorie>();
            ShowInfo();
            if (risiko != null) { Zyklus.Zyklus = risiko.zyklus; Zyklus.Date = risiko.last; }
            m_grid.AutoGenerateColumns = true;
            m_grid.DataSource = risiko?.histories;
        }

        void ShowInfo() => m_info.Text = m_risiko == null ? "" : string.Format("Messgröße: {0}    Prüfung: {1}    Zyklus: {2}", m_risiko.messgroesse, m_risiko.pruefung, m_risiko.ZyklusText());
    }

    /// <summary>The measures of a risk: the list of its preventive measures with their editor (the selected one is kept by the node), below all measures (preventive, then reactive).</summary>
    public class RisikoMassnahme : RisikoPage
    {
        protected Versicherungen m_versicherungen;
        protected INumberConvertible<double> m_currency;
        public readonly MassnahmeListe Liste = new MassnahmeListe { Dock = DockStyle.Left };
        public readonly PraeventiveMassnahme Editor = new PraeventiveMassnahme();

        public RisikoMassnahme()
        {
            m_grid.AllowUserToAddRows = false; m_grid.ReadOnly = true; m_grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            m_grid.Dock = DockStyle.Bottom; m_grid.Height = 120;
            var editor = new Panel { Dock = DockStyle.Fill, AutoScroll = true };
            editor.Controls.Add(Editor);
            Controls.Add(editor);
            Controls.Add(Liste);
            editor.BringToFront();
            Liste.Editor = Editor;
            // The editor binds its fields through a context of its own: under Mono the one inherited from the
            // window was found missing (after another page's grid refused an entry), and nothing typed reached the measure.
            Editor.BindingContext = new BindingContext();
        }

        public override void SetDocument(IDocument doc) { base.SetDocument(doc); Editor.SetDocument(doc); }

        public void SetRisiko(Risiko risiko, INumberConvertible<double> currency, Versicherungen versicherungen)
        {
            m_risiko = risiko;
            m_currency = currency;
            m_versicherungen = versicherungen;
            var rows = risiko.praeventiv.Cast<Massnahme>().Concat(risiko.reaktiv).Select(m => new
            {
                Art = m is teldarel.data.PraeventiveMassnahme ? "präventiv" : "reaktiv",
                Bezeichnung = m.bezeichnung,
                Zielsetzung = m.zielsetzung,
                Versicherung = m.Art == Massnahme.ArtVersicherung ? versicherungen?.ByID(m.versicherung)?.MixMemberName : "",
                Kosten = m.Einfuehrungskosten,
            }).ToList();
            m_grid.AutoGenerateColumns = true;
            m_grid.DataSource = rows;
            Editor.Versicherungen = versicherungen;
            Liste.Massnahmen = risiko.praeventiv;
            Liste.Vorschlaege(risiko);
        }

        /// <summary>Index of the selected preventive measure; -1 when none.</summary>
        public int SelectedMassnahme
        {
            get => Liste.SelectedMassnahme;
            set => Liste.SelectedMassnahme = value;
        }
    }
}

namespace norlebex.Risiken
{
    /// <summary>
    /// The relevance scale of the document: the basis value (its name and amount, typed in) and the upper limits of the five
    /// relevance classes as shares of it and as amounts (of the base the risks are classified against: without a typed one, the computed default).
    /// </summary>
    public class RelevanzSkala : UserControl
    {
        protected readonly DataGridView m_grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
        protected readonly TextBox m_basis = new TextBox { Name = "Basisgroesse", Width = 150 };
        protected readonly TextBox m_wert = new TextBox { Name = "Basiswert", Width = 150 };
        protected readonly ErrorProvider m_fehler = new ErrorProvider { BlinkStyle = ErrorBlinkStyle.NeverBlink };
        protected RisikoRelevanz m_relevanz;
        protected INumberConvertible<double> m_currency;
        protected IDocument m_document;

        public RelevanzSkala()
        {
            m_grid.Columns.Add("Relevanz", "Relevanz");
            m_grid.Columns.Add("Prozent", "Obergrenze in % der Basis");
            m_grid.Columns.Add("Betrag", "Obergrenze");
            m_grid.Columns[0].ReadOnly = m_grid.Columns[2].ReadOnly = true;
            m_grid.CellEndEdit += OnCellEndEdit;
            var kopf = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            kopf.Controls.AddRange(new Control[] { new Label { Text = "Basisgröße", AutoSize = true }, m_basis, new Label { Text = "Basiswert", AutoSize = true }, m_wert });
            // Both are written (RI.Risikorelevanz's basis and wert: the report and the risks' classes read them), the name as typed, the value
            // when its entry is done, as the other amount boxes take theirs; text that is no amount is not taken, and is marked.
            m_basis.TextChanged += (s, e) => { if (m_relevanz != null) m_relevanz.basis = m_basis.Text; };
            m_wert.Validated += (s, e) =>
            {
                bool ok = TryParse(m_wert.Text, out double v);
                m_fehler.SetError(m_wert, ok ? "" : "\"" + m_wert.Text + "\" ist kein Betrag");
                if (ok && m_relevanz != null) { m_relevanz.wert = v; Fill(); }
            };
            Controls.Add(m_grid);
            Controls.Add(kopf);
        }

        public void SetRelevanz(RisikoRelevanz relevanz, INumberConvertible<double> currency, Evdavik.Aggr.GeneralOptions options = null, IDocument doc = null)
        {
            m_relevanz = null; // the boxes are filled, not typed in
            m_currency = currency;
            m_document = doc;
            m_basis.Text = relevanz?.basis;
            m_wert.Text = relevanz == null ? "" : currency?.Format(relevanz.wert) ?? relevanz.wert.ToString("N0");
            m_fehler.SetError(m_wert, "");
            m_relevanz = relevanz;
            m_grid.Columns[1].ReadOnly = options != null && !options.relevanzeditable; // Extras, Einstellungen, "Allgemein": "Relevanz bearbeitbar"
            Fill();
        }

        private bool TryParse(string text, out double v)
        {
            if (m_currency == null) return double.TryParse(text, out v);
            try { v = m_currency.Parse(text, true); return true; } catch (Exception) { v = 0; return false; }
        }

        protected static readonly string[] Limits = { "limit12", "limit23", "limit34", "limit45" };

        protected void Fill()
        {
            m_grid.Rows.Clear();
            if (m_relevanz == null) return;
            double basis = m_document == null ? m_relevanz.wert : new data.RisikoRelevanzService(m_document, m_relevanz, new RisikoRelevanzSkala(m_relevanz), false).BasisWert;
            for (int i = 0; i < Limits.Length; i++)
            {
                float limit = (float)typeof(RisikoRelevanz).GetField(Limits[i]).GetValue(m_relevanz);
                double betrag = limit * basis;
                m_grid.Rows.Add((i + 1).ToString(), (limit * 100).ToString("0.##"), m_currency?.Format(betrag) ?? betrag.ToString("N0"));
            }
        }

        private void OnCellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (m_relevanz == null || e.RowIndex < 0 || e.RowIndex >= Limits.Length) return;
            if (float.TryParse(Convert.ToString(m_grid.Rows[e.RowIndex].Cells[1].Value), out float p))
                typeof(RisikoRelevanz).GetField(Limits[e.RowIndex]).SetValue(m_relevanz, p / 100f);
            Fill();
        }
    }

    /// <summary>The former four-class relevance scale (display only).</summary>
    public class RelevanzSkala4 : RelevanzSkala { }
}

namespace norlebex.Risiken.Forms
{
    /// <summary>Head of a risk folder: its name and the buttons to add a risk or a subfolder.</summary>
    public class FolderEditControl : UserControl
    {
        public readonly TextBox BoxName = new TextBox { Width = 250 };
        public readonly Button NewRisiko = new Button { Text = "Neues Risiko", AutoSize = true };
        public readonly Button NewFolder = new Button { Text = "Neuer Ordner", AutoSize = true };

        public FolderEditControl()
        {
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true };
            panel.Controls.AddRange(new Control[] { BoxName, NewRisiko, NewFolder });
            Controls.Add(panel);
            AutoSize = true;
        }
    }
}

namespace norlebex.Risiken
{
    /// <summary>The risk catalogue as a tree: categories, their risk fields and the catalogue risks of each field.</summary>
    public class Risikofelder : UserControl
    {
        protected readonly TreeView m_tree = new TreeView { Dock = DockStyle.Fill };
        private Evdavik.Nodes.FormNode m_node;

        public Risikofelder() { Controls.Add(m_tree); }

        public Evdavik.Nodes.FormNode Node
        {
            get => m_node;
            set { m_node = value; Fill(Evdavik.Services._RIServicesExtension.RisikoKategorien(Evdavik.Services._CentralServices.Catalog(Evdavik.Central.Instance))); }
        }

        public void Fill(Risikokategorien katalog)
        {
            m_tree.BeginUpdate();
            m_tree.Nodes.Clear();
            foreach (var k in katalog.katalog ?? new Risikokategorie[0])
            {
                var kn = m_tree.Nodes.Add(k.bezeichnung);
                foreach (var f in k.risikofelder ?? new Risikofeld[0])
                {
                    var fn = kn.Nodes.Add(f.bezeichnung);
                    foreach (var r in f.katalog ?? new Katalogrisiko[0]) fn.Nodes.Add(r.titel_);
                }
            }
            m_tree.EndUpdate();
        }
    }

    /// <summary>
    /// Risk check: the catalogue risks of the chosen fields (all when Filter is empty) with a tick
    /// for those in the inventory; ticking one takes it into the inventory.
    /// </summary>
    public class Risikocheck : UserControl
    {
        protected readonly CheckedListBox m_list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
        private Risikoinventar m_ri;
        private bool m_filling;

        public Risikocheck()
        {
            Controls.Add(m_list);
            m_list.ItemCheck += OnItemCheck;
        }

        public Evdavik.Nodes.FormNode Node { get; set; }
        /// <summary>Ids of the risk fields shown; empty for all.</summary>
        public System.Collections.Generic.List<string> Filter { get; } = new System.Collections.Generic.List<string>();

        private sealed class Entry
        {
            public Risikokategorie Kategorie; public Risikofeld Feld; public Katalogrisiko Risiko;
            public override string ToString() => Feld.bezeichnung + ": " + Risiko.titel_;
        }

        public Risikoinventar Risikoinventar
        {
            get => m_ri;
            set { m_ri = value; Fill(Evdavik.Services._RIServicesExtension.RisikoKategorien(Evdavik.Services._CentralServices.Catalog(Evdavik.Central.Instance))); }
        }

        public void Fill(Risikokategorien katalog)
        {
            m_filling = true;
            m_list.Items.Clear();
            foreach (var k in katalog.katalog ?? new Risikokategorie[0])
                foreach (var f in (k.risikofelder ?? new Risikofeld[0]).Where(f => Filter.Count == 0 || Filter.Contains(f.id)))
                    foreach (var r in f.katalog ?? new Katalogrisiko[0])
                        m_list.Items.Add(new Entry { Kategorie = k, Feld = f, Risiko = r }, m_ri != null && m_ri.Risiken.Any(x => x.catnr == r.catnr && !string.IsNullOrEmpty(r.catnr) || x.titel == r.titel_));
            m_filling = false;
        }

        private void OnItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (m_filling || m_ri == null || e.NewValue != CheckState.Checked) return;
            var entry = (Entry)m_list.Items[e.Index];
            var risk = new Risiko { titel = entry.Risiko.titel_, cat = entry.Kategorie.sign, feld = entry.Feld.id, catnr = entry.Risiko.catnr, Risikobeschreibung = entry.Risiko.frage };
            m_ri.add(ref risk);
        }
    }
}

namespace norlebex.Risiken.Forms
{
    /// <summary>The relevance page of a risk: the scale's classes with their limits; the chosen class is the risk's relevance.</summary>
    public class FormRisikoRelevanz : RisikoPage
    {
        protected readonly RisikoRelevanz m_control = new RisikoRelevanz { Dock = DockStyle.Fill };

        public FormRisikoRelevanz()
        {
            Controls.Remove(m_grid);
            Controls.Add(m_control);
            m_control.BringToFront();
            m_control.ValueChanged += (s, e) => { if (m_risiko != null) m_risiko.Relevanz = m_control.RRelevanz; };
        }

        public void SetRisiko(Risiko risiko, INumberConvertible<double> currency, IRisikoRelevanz bewertung)
        {
            m_risiko = risiko;
            m_control.Currency = currency;
            m_control.RelevanzSkala = bewertung;
            if (risiko != null) m_control.RRelevanz = risiko.Relevanz;
        }
    }
}

namespace norlebex.Risiken.Forms
{
    /// <summary>Choice of the insurance a measure of the kind "insurance" refers to (by vid; -1 for none).</summary>
    public class RisikoVersicherung : UserControl
    {
        protected readonly ComboBox m_box = new ComboBox { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
        private Versicherungen m_versicherungen;
        private int m_selected = -1;

        public RisikoVersicherung()
        {
            Controls.Add(m_box);
            Height = m_box.Height;
            m_box.SelectedIndexChanged += (s, e) => { if (m_box.SelectedItem is teldarel.data.Versicherung v && v.vid != m_selected) { m_selected = v.vid; SelectedVersicherungChanged?.Invoke(this, EventArgs.Empty); } };
        }

        public event EventHandler SelectedVersicherungChanged;

        public Versicherungen Versicherungen
        {
            get => m_versicherungen;
            set
            {
                m_versicherungen = value;
                m_box.Items.Clear();
                if (value != null) m_box.Items.AddRange(value.items.Cast<object>().ToArray());
                SelectedVersicherung = m_selected;
            }
        }

        public int SelectedVersicherung
        {
            get => m_selected;
            set
            {
                m_selected = value;
                var v = m_versicherungen?.ByID(value);
                m_box.SelectedItem = v;
                if (v == null) m_box.SelectedIndex = -1;
            }
        }
    }

    /// <summary>Details of a measure: costs, approval, implementation and review, bound to the measure.</summary>
    public class MassnahmeDetails : UserControl
    {
        private static readonly (string member, string label)[] Felder =
        {
            ("Einfuehrungskosten", "Einführungskosten"), ("Freigegeben_durch", "Freigegeben durch"), ("Freigegeben_am", "Freigegeben am"),
            ("Durchfuehrung_Durch", "Durchführung durch"), ("Durchfuehrung_Begin", "Beginn"), ("Durchfuehrung_Ende", "Ende"),
            ("Feststellung_durch", "Feststellung durch"), ("Feststellung_am", "Feststellung am"),
        };
        protected readonly TableLayoutPanel m_panel = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
        private readonly Control[] m_edits;
        /// <summary>The fields are bound once, to this source, which gets each measure shown (Mono keeps a binding removed from a box writing to its measure).</summary>
        private readonly BindingSource m_source = new BindingSource { DataSource = typeof(Massnahme) };
        private Massnahme m_massnahme;
        protected IDocument m_document;

        public MassnahmeDetails()
        {
            // Dates are shown and entered as text too (an unset date is DateTime.MinValue, which a date picker cannot show).
            m_edits = Felder.Select(f => (Control)new TextBox { Width = 250 }).ToArray();
            for (int i = 0; i < Felder.Length; i++)
            {
                m_panel.Controls.Add(new Label { Text = Felder[i].label, AutoSize = true }, 0, i);
                m_panel.Controls.Add(m_edits[i], 1, i);
                // Written as typed, as the measure's name is: under Mono a click on the tree may not validate the box.
                m_edits[i].DataBindings.Add("Text", m_source, Felder[i].member, true, DataSourceUpdateMode.OnPropertyChanged);
            }
            Controls.Add(m_panel);
            AutoSize = true;
        }

        public void SetDocument(IDocument doc) => m_document = doc;

        public Massnahme Massnahme
        {
            get => m_massnahme;
            set
            {
                m_massnahme = value;
                m_source.DataSource = (object)value ?? typeof(Massnahme);
            }
        }
    }
}
