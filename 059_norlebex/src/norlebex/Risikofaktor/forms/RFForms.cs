using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Evdavik.TimeSeries;
using norlebex.Jitter;

namespace norlebex.Risikofaktor
{
	/// <summary>
	/// Grid of the defined risk factors: one row per definition with id, label, group, bounds,
	/// processes and the expected values of the simulated years; below it the selected factor's
	/// processes and parameters (FormRFProcess), whose edits update its row.
	/// </summary>
	public class FormRFDefinition : UserControl
	{
		protected readonly DataGridView m_grid;
		protected readonly FormRFProcess m_process = new FormRFProcess { Dock = DockStyle.Bottom };
		protected Faktoreninventar m_fi;

		public FormRFDefinition()
		{
			m_grid = new DataGridView()
			{
				Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
				SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, RowHeadersVisible = false,
				AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
			};
			Controls.Add(m_grid);
			Controls.Add(m_process);
			Resize += (s, e) => m_process.Height = Height / 2;
			// (Mono raises it while a row is added, before its cells hold their values)
			m_grid.SelectionChanged += (s, e) => { if (m_fi != null && m_grid.CurrentRow?.Cells["ID"].Value is string id) m_process.SetFaktor(m_fi.CurrentSzenario[id]); };
		}

		protected virtual int Years => FormRFProcess.T;

		void FaktorChanged(object sender, string id, string property)
		{
			var rf = m_fi.CurrentSzenario[id];
			foreach (var row in m_grid.Rows.Cast<DataGridViewRow>().Where(r => (string)r.Cells["ID"].Value == id))
			{
				row.Cells["processes"].Value = string.Join(", ", rf.ProcessIDs);
				for (int y = 0; y < Years; y++) row.Cells["EW" + y].Value = rf.Erwartungswert(y);
			}
			m_grid.AutoResizeColumns();
		}

		public virtual void SetData(Faktoreninventar fi, IEnumerable<ITSDef> definitions)
		{
			if (m_fi != null) m_fi.CurrentSzenario.RFChanged -= FaktorChanged;
			m_fi = fi;
			if (fi != null) fi.CurrentSzenario.RFChanged += FaktorChanged;
			// All factors exist before the first one is simulated: they are simulated together, and
			// one made later would find the results without its own values.
			fi?.CurrentSzenario.EnsureCreation(definitions);
			m_grid.Rows.Clear();
			m_grid.Columns.Clear();
			m_grid.Columns.Add("ID", "ID");
			m_grid.Columns.Add("label", "Bezeichnung");
			m_grid.Columns.Add("group", "Gruppe");
			m_grid.Columns.Add("min", "Min");
			m_grid.Columns.Add("max", "Max");
			m_grid.Columns.Add("processes", "Prozesse");
			for (int y = 0; y < Years; y++) m_grid.Columns.Add("EW" + y, (y + 1).ToString());
			foreach (var d in definitions)
			{
				var rf = fi?.CurrentSzenario[d.ID];
				var cells = new List<object>() { d.ID, d.label, d.group, d.MinValue, d.MaxValue, rf == null ? string.Empty : string.Join(", ", rf.ProcessIDs) };
				for (int y = 0; y < Years; y++) cells.Add(rf?.Erwartungswert(y));
				m_grid.Rows.Add(cells.ToArray());
			}
		}

		public DataGridViewRow GetCurrentRow() => m_grid.CurrentRow;

		public void SetCurrentRow(int index)
		{
			if (index >= 0 && index < m_grid.Rows.Count)
				m_grid.CurrentCell = m_grid.Rows[index].Cells[0];
		}
	}

	/// <summary>The definition grid with id, label and the expected values only.</summary>
	public class FormRFDefinitionSimple : FormRFDefinition
	{
		public override void SetData(Faktoreninventar fi, IEnumerable<ITSDef> definitions)
		{
			base.SetData(fi, definitions);
			foreach (var c in new[] { "group", "min", "max", "processes" }) m_grid.Columns[c].Visible = false;
		}
	}

	/// <summary>Overview of the expected values of all risk factors over the simulated years.</summary>
	public class FormRFOverview : FormRFDefinitionSimple
	{
		public FormRFOverview() { m_process.Visible = false; }
	}

	/// <summary>Lists the effects (Wirkungen) of the risk factors on the plan figures.</summary>
	public class FormRFSchwankungWirkung : UserControl
	{
		private readonly DataGridView m_grid;
		private Faktoreninventar m_fi;

		public FormRFSchwankungWirkung()
		{
			m_grid = new DataGridView() { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells };
			m_grid.Columns.Add("target", "Ziel");
			m_grid.Columns.Add("rf", "Risikofaktor");
			m_grid.Columns.Add("param", "Elastizität");
			m_grid.Columns.Add("style", "Art");
			m_grid.Columns.Add("disabled", "inaktiv");
			Controls.Add(m_grid);
		}

		public Faktoreninventar FaktorenInventar
		{
			get { return m_fi; }
			set
			{
				m_fi = value;
				m_grid.Rows.Clear();
				foreach (var w in (IEnumerable<RFWirkung>)m_fi?.Wirkungen ?? new RFWirkung[0])
					foreach (var e in w.Elasticities)
						m_grid.Rows.Add(w.Target?.Name, e.Risikofaktor, e.Param, e.ElastStyle, e.Disabled);
			}
		}
	}

	/// <summary>Editor of the user-defined risk factor definitions (id, label, group, bounds); below it the formula of the
	/// selected factor (FormRFFormula).</summary>
	public class RFUserDefined : UserControl
	{
		private readonly DataGridView m_grid;
		private readonly Evdavik.Risikofaktor.FormRFFormula m_formula = new Evdavik.Risikofaktor.FormRFFormula { Dock = DockStyle.Bottom };
		private BindingList<RFDef> m_udfaktoren;

		public RFUserDefined()
		{
			m_grid = new UDGrid() { Dock = DockStyle.Fill, AutoGenerateColumns = false };
			m_grid.Columns.Add(new DataGridViewTextBoxColumn() { DataPropertyName = "ID", HeaderText = "ID" });
			m_grid.Columns.Add(new DataGridViewTextBoxColumn() { DataPropertyName = "label", HeaderText = "Bezeichnung" });
			m_grid.Columns.Add(new DataGridViewTextBoxColumn() { DataPropertyName = "group", HeaderText = "Gruppe" });
			m_grid.Columns.Add(new DataGridViewTextBoxColumn() { DataPropertyName = "MinValue", HeaderText = "Min" });
			m_grid.Columns.Add(new DataGridViewTextBoxColumn() { DataPropertyName = "MaxValue", HeaderText = "Max" });
			m_grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells; // after the columns: Mono sizes the new row's cells while a column is added
			Controls.Add(m_grid);
			Controls.Add(m_formula);
			// A typed cell ends the adding of the new row's factor (Mono's grid, moving on to its next new row, cancels a factor still being added).
			m_grid.CellEndEdit += (s, e) => ((CurrencyManager)m_grid.BindingContext[m_grid.DataSource]).EndCurrentEdit();
			m_grid.SelectionChanged += (s, e) => { if (Inventar != null && m_grid.CurrentRow?.DataBoundItem is RFDef def && !string.IsNullOrEmpty(def.ID)) m_formula.SetRF(new TSWithDef(def, Inventar.CurrentSzenario[def.ID]), Inventar.NonDisabledFaktorDefinitions(RFSetup.CurrentDefinitions.All)); };
		}

		/// <summary>The grid adds one new row's factor at a time: Mono's grid, while it adds the item of the row the user entered,
		/// takes the added row for its new row and would add a second one.</summary>
		class UDGrid : DataGridView
		{
			bool m_adding;
			protected override void OnUserAddedRow(DataGridViewRowEventArgs e)
			{
				if (m_adding) return;
				m_adding = true;
				try { base.OnUserAddedRow(e); }
				finally { m_adding = false; }
			}
		}

		public Faktoreninventar Inventar { get; set; }

		public BindingList<RFDef> udfaktoren
		{
			get { return m_udfaktoren; }
			set { m_udfaktoren = value; m_grid.DataSource = value; }
		}
	}
}
