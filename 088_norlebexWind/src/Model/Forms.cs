using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace norlebex.Wind
{
	/// <summary>
	/// Edit page shared by the park, scenario and cluster forms: a property grid for the item, its costs and efficiencies and,
	/// where the item has children, a list of them with "Neu"/"Löschen"; double click on a child
	/// raises the form's click event (the nodes select the child node).
	/// </summary>
	public class WindItemForm : UserControl
	{
		protected readonly PropertyGrid grid = new PropertyGrid { Dock = DockStyle.Fill, ToolbarVisible = false };
		protected readonly ListBox list = new ListBox { Dock = DockStyle.Fill };
		protected readonly Button neu = new Button { Text = "Neu", Dock = DockStyle.Top };
		protected readonly Button loeschen = new Button { Text = "Löschen", Dock = DockStyle.Top };
		readonly Panel kinder = new Panel { Dock = DockStyle.Right, Width = 220 };
		/// <summary>The cost values of the item for the cost positions of its scope.</summary>
		protected readonly KostenControl kosten = new KostenControl { Dock = DockStyle.Bottom, Height = 180 };
		/// <summary>The efficiency values of the item for the efficiency positions of its scope ("Wirkungsgrade"): min, plan, max in its operating years.</summary>
		protected readonly DataGridView wirkungsgrade = new DataGridView { Dock = DockStyle.Bottom, Height = 90, AutoGenerateColumns = false, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
		WirkungsgradDef[] m_wirkungsgradDefs;

		public WindItemForm(bool withChildren)
		{
			Controls.Add(grid);
			Controls.Add(kosten);
			foreach (var (name, text) in new[] { ("id", "Wirkungsgrad"), ("min", "Minimum"), ("plan", "Plan"), ("max", "Maximum"), ("validfrom1", "Ab Betriebsjahr"), ("validto1", "Bis Betriebsjahr") })
				wirkungsgrade.Columns.Add(new DataGridViewTextBoxColumn { Name = name, DataPropertyName = name, HeaderText = text, ReadOnly = name == "id" });
			new AscendingValidator<double>(wirkungsgrade, wirkungsgrade.Columns["min"], wirkungsgrade.Columns["plan"], wirkungsgrade.Columns["max"]);
			wirkungsgrade.CellFormatting += (s, e) => { if (e.ColumnIndex == 0 && e.RowIndex < m_wirkungsgradDefs.Length) e.Value = m_wirkungsgradDefs[e.RowIndex].label; };
			Controls.Add(wirkungsgrade);
			if (withChildren)
			{
				kinder.Controls.Add(list);
				kinder.Controls.Add(loeschen);
				kinder.Controls.Add(neu);
				Controls.Add(kinder);
				list.DoubleClick += (s, e) => { if (list.SelectedItem != null) OnChildClicked(list.SelectedItem); };
			}
		}

		protected virtual void OnChildClicked(object child) { }

		/// <summary>As the cost grid: a value set for each efficiency position of the scope, one missing added with the position's default years.</summary>
		protected void ShowWirkungsgrade(Windpark park, List<Wirkungsgrad> werte, Scope scope)
		{
			m_wirkungsgradDefs = park.wirkungsgradstruktur.positionen.Where(d => d.scope == scope).ToArray();
			foreach (var d in m_wirkungsgradDefs.Where(d => !werte.Any(w => w.id == d.id)))
				werte.Add(new Wirkungsgrad { id = d.id, validfrom = d.DefaultValidFrom, validto = d.DefaultValidTo });
			wirkungsgrade.DataSource = m_wirkungsgradDefs.Select(d => werte.First(w => w.id == d.id)).ToArray();
		}

		protected void ShowChildren<T>(BindingList<T> children)
		{
			list.DataSource = null;
			list.DataSource = children;
		}
	}

	public class FormPark : WindItemForm
	{
		public delegate void SzenarioClickedHandler(Szenario szenario);
		public event SzenarioClickedHandler SzenarioClicked;
		Windpark m_park;

		public FormPark() : base(true)
		{
			neu.Click += (s, e) => m_park.Szenarien.Add(new Szenario { wkt = 1, name = "Szenario " + (m_park.Szenarien.Count + 1) });
			loeschen.Click += (s, e) => { if (list.SelectedItem is Szenario sz) m_park.Szenarien.Remove(sz); };
		}

		public void SetData(Windpark park)
		{
			m_park = park;
			grid.SelectedObject = park;
			kosten.SetData(park.kostenstruktur, park.__Costs, Scope.park);
			ShowWirkungsgrade(park, park.__Efficiencies, Scope.park);
			ShowChildren(park.Szenarien);
		}

		protected override void OnChildClicked(object child) => SzenarioClicked?.Invoke((Szenario)child);
	}

	public class FormSzenario : WindItemForm
	{
		public delegate void ClusterClickedHandler(Cluster cl);
		public event ClusterClickedHandler ClusterClicked;
		Szenario m_szenario;

		/// <summary>The scenario's share of the investment in each quarter of the plan years (its InvSpread).</summary>
		readonly DataGridView anteile = new DataGridView { Dock = DockStyle.Left, Width = 230, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
		BindingList<InvShare> m_anteile;

		public FormSzenario() : base(true)
		{
			neu.Click += (s, e) => m_szenario.cluster.Add(new Cluster
				{ name = "Cluster " + (m_szenario.cluster.Count + 1), Inbetriebnahme = DateTime.Today.AddYears(3), Betriebsdauer = 30 });
			loeschen.Click += (s, e) => { if (list.SelectedItem is Cluster cl) m_szenario.cluster.Remove(cl); };
			Controls.Add(anteile);
			anteile.CellValueChanged += (s, e) => m_szenario.InvSpread = m_anteile.Select(a => a.share).ToArray();
			anteile.DataBindingComplete += (s, e) =>
			{
				(anteile.Columns["quartal"].HeaderText, anteile.Columns["quartal"].ReadOnly) = ("Quartal ab", true);
				anteile.Columns["share"].HeaderText = "Anteil (1 = 100 %)";
			};
		}

		public void SetData(Windpark park, Szenario szenario)
		{
			m_szenario = szenario;
			grid.SelectedObject = szenario;
			kosten.SetData(park.kostenstruktur, szenario.__Costs, Scope.szenario);
			ShowWirkungsgrade(park, szenario.__Efficiencies, Scope.szenario);
			ShowChildren(szenario.cluster);
			// a quarter of the plan years a row, from the park's start
			m_anteile = new BindingList<InvShare>(Enumerable.Range(0, park.MaxYears * 4).Select(q => new InvShare
				{ quartal = park.StartPoint.AddMonths(3 * q).ToShortDateString(), share = q < szenario.InvSpread?.Length ? szenario.InvSpread[q] : 0 }).ToList());
			anteile.DataSource = m_anteile;
		}

		protected override void OnChildClicked(object child) => ClusterClicked?.Invoke((Cluster)child);
	}

	public class FormCluster : WindItemForm
	{
		public FormCluster() : base(false) { }

		public void SetData(Windpark park, Cluster cluster)
		{
			grid.SelectedObject = cluster;
			kosten.SetData(park.kostenstruktur, cluster.__Costs, Scope.cluster);
			ShowWirkungsgrade(park, cluster.__Efficiencies, Scope.cluster);
		}
	}
}
