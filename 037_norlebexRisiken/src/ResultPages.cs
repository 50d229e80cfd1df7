// The simulation option pages "Simulationsergebnisse" (which results get mean/quantiles/...)
// and "Korrelationsmessung" (which result pairs get their correlation measured).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.Framework.Simulation;
using Evdavik.Sim;

namespace norlebex.Risiken
{
    /// <summary>Document member of the document's own result requests.</summary>
    public static class ResultsExtension
    {
        public static readonly DocMbr<QuantilManager> Request = "Evdavik.ResultRequest";
    }

    /// <summary>A pair of result positions whose correlation the simulation measures.</summary>
    public class CorrelationPair
    {
        public string Position1 { get; set; }
        public string Position2 { get; set; }
    }

    /// <summary>The correlations to measure (document member SimResult.Correlation).</summary>
    public class CorrelationRequest
    {
        public List<CorrelationPair> Pairs { get; set; } = new List<CorrelationPair>();
    }

    public static class CorrelationRequestExtension
    {
        public static CorrelationRequest CorrelationRequest(this IReadonlyDoc doc) => doc.Get(Evdavik.Aggr.SimResult.Correlation);
    }

    /// <summary>Base of both pages: a grid over the edited list plus a picker of the result positions.</summary>
    public abstract class ResultListPage : UserControl
    {
        protected readonly DataGridView m_grid = new DataGridView { Dock = DockStyle.Fill, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
        protected readonly ComboBox m_positions = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 250 };
        protected readonly Func<IEnumerable<IDisplayPosition>> m_getResultList;

        protected ResultListPage(string title, Func<IEnumerable<IDisplayPosition>> getResultList)
        {
            m_getResultList = getResultList;
            var top = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 30 };
            top.Controls.Add(new Label { Text = Evdavik.Central.Instance.Translator()[title], AutoSize = true, Padding = new Padding(0, 6, 6, 0) });
            top.Controls.Add(m_positions);
            var add = new Button { Text = "+", Width = 30 };
            add.Click += (s, e) => { if (m_positions.SelectedItem is PositionItem p) AddPosition(p.Name); };
            top.Controls.Add(add);
            Controls.Add(m_grid);
            Controls.Add(top);
            m_positions.DropDown += (s, e) => FillPositions();
            // the columns headed by their texts in the string table (Results.<property>)
            m_grid.DataBindingComplete += (s, e) => { foreach (DataGridViewColumn c in m_grid.Columns) c.HeaderText = Evdavik.Central.Instance.Translator()["Results." + c.DataPropertyName]; };
        }

        protected sealed class PositionItem
        {
            public string Name, Label;
            public override string ToString() => Label ?? Name;
        }

        /// <summary>All result positions (flattened); empty while the background list is not ready.</summary>
        protected void FillPositions()
        {
            if (m_positions.Items.Count > 0) return;
            IEnumerable<IDisplayPosition> list;
            try { list = m_getResultList?.Invoke() ?? Enumerable.Empty<IDisplayPosition>(); }
            catch (InvalidOperationException) { return; }
            var all = new List<IDisplayPosition>();
            void Walk(IEnumerable<IDisplayPosition> ps) { foreach (var p in ps) { if (!p.Ignore) all.Add(p); if (p.Children != null) Walk(p.Children); } }
            Walk(list);
            m_positions.Items.AddRange(all.Select(p => (object)new PositionItem { Name = p.Name, Label = p.Label }).ToArray());
        }

        protected abstract void AddPosition(string name);
    }

    /// <summary>The result requests: one row per position with the statistics wanted (edits go straight into the list).</summary>
    public class ResultPage : ResultListPage
    {
        readonly QuantilCollection m_list;
        public ResultPage(IFormOptions form, QuantilCollection list, string title, Func<IEnumerable<IDisplayPosition>> getResultList) : base(title, getResultList)
        {
            m_list = list;
            m_grid.DataBindingComplete += (s, e) => m_grid.Columns["Name"].Visible = false; // the position's key; "Label" shows its text
            m_grid.DataSource = m_list;
        }

        protected override void AddPosition(string name)
        {
            if (m_list.All(q => !string.Equals(q.Name, name, StringComparison.OrdinalIgnoreCase)))
                m_list.Add(new QuantilDefinition { Name = name });
        }
    }

    /// <summary>The correlation pairs; OK/Apply stores the request in the document.</summary>
    public class CorrelationPage : ResultListPage
    {
        readonly IDocument m_doc;
        readonly CorrelationRequest m_request;
        readonly System.ComponentModel.BindingList<CorrelationPair> m_pairs;
        string m_pending;

        public CorrelationPage(IDocument doc, IFormOptions form, CorrelationRequest request, string title, SupportedResultListGenerator generator)
            : base(title, () => generator?.ResultList ?? throw new InvalidOperationException("check simulation for errors", generator?.Exception))
        {
            m_doc = doc;
            m_request = request ?? new CorrelationRequest();
            m_pairs = new System.ComponentModel.BindingList<CorrelationPair>(m_request.Pairs.Select(p => new CorrelationPair { Position1 = p.Position1, Position2 = p.Position2 }).ToList());
            m_grid.DataSource = m_pairs;
            m_grid.CellFormatting += (s, e) => { if (e.Value is string name) { e.Value = Evdavik.Aggr.CulturePositionLabel.GetLabel(name); e.FormattingApplied = true; } }; // the positions' labels
            if (form != null) form.ApplyClicked += bOK => { if (bOK) Save(); };
        }

        /// <summary>The first chosen position waits for its partner; the second completes the pair.</summary>
        protected override void AddPosition(string name)
        {
            if (m_pending == null) { m_pending = name; return; }
            if (m_pending != name) m_pairs.Add(new CorrelationPair { Position1 = m_pending, Position2 = name });
            m_pending = null;
        }

        void Save()
        {
            m_request.Pairs = m_pairs.Where(p => !string.IsNullOrEmpty(p.Position1) && !string.IsNullOrEmpty(p.Position2)).ToList();
            if (m_doc is BaseDocument bd && m_doc.Member.ContainsKey(Evdavik.Aggr.SimResult.Correlation.ID))
                bd.Set(Evdavik.Aggr.SimResult.Correlation, m_request);
        }
    }
}
