using System;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.TimeSeries
{
	/// <summary>
	/// Editor of one risk factor's processes: its Y and epsilon process, chosen from the registered ones, and the parameters of
	/// its chain (RFProcessChain.AddParameter): single values in the left grid, yearly values from year -1 on in the right one.
	/// RFGridLines hands the grids' events to the parameter controls, which write the factor's parameter set.
	/// T is the number of years the processes are parametrised, shown and simulated for.
	/// </summary>
	public class FormRFProcess : UserControl, IProcessForm
	{
		public static int T { get; set; } = 10;

		const int StartYear = -1;
		readonly ComboBox m_y = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "label", Width = 220 };
		readonly ComboBox m_eps = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "label", Width = 220 };
		readonly DataGridView m_single = Grid(DockStyle.Left), m_vector = Grid(DockStyle.Fill);
		readonly RFGridLines m_lines = new RFGridLines();
		Risikofaktor m_faktor;

		public FormRFProcess()
		{
			m_single.Columns.Add(new DataGridViewTextBoxColumn { Name = "Wert", HeaderText = "Wert", ValueType = typeof(double) });
			for (int y = StartYear; y < T; y++) m_vector.Columns.Add("Y" + y, y.ToString());
			var top = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
			top.Controls.AddRange(new Control[] { new Label { Text = "Prozess", AutoSize = true }, m_y, new Label { Text = "Zufall", AutoSize = true }, m_eps });
			Controls.AddRange(new Control[] { m_vector, m_single, top });
			m_y.SelectedIndexChanged += (s, e) => SetProcess(0, (RFProcess)m_y.SelectedItem);
			m_eps.SelectedIndexChanged += (s, e) => SetProcess(1, (RFProcess)m_eps.SelectedItem);
		}

		static DataGridView Grid(DockStyle dock) => new ParamGrid
		{
			Dock = dock, Width = 260, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersWidth = 90,
			ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
		};

		/// <summary>Return in the grid's last row ends and validates the edit there (which writes the parameter), as on .NET: Mono's grid
		/// moves below its last row and throws, leaving the entry uncommitted (showing the factor again dropped it).</summary>
		class ParamGrid : DataGridView
		{
			static readonly bool Mono = Type.GetType("Mono.Runtime") != null;
			protected override bool ProcessDataGridViewKey(KeyEventArgs e)
			{
				if (!Mono || e.KeyData != Keys.Return || CurrentCellAddress.Y != RowCount - 1) return base.ProcessDataGridViewKey(e);
				if (EndEdit()) OnCellValidated(new DataGridViewCellEventArgs(CurrentCellAddress.X, CurrentCellAddress.Y));
				return true;
			}
		}

		/// <summary>Shows the factor's processes and parameters; their edits go to the factor.</summary>
		public void SetFaktor(Risikofaktor faktor)
		{
			m_faktor = null;
			m_y.DataSource = RFProcess.GetProcesses()?.ToList();
			m_eps.DataSource = RFProcess.GetEpsProcesses()?.ToList();
			m_y.SelectedItem = RFProcess.GetProcess(faktor.ProcessIDs[0]);
			m_eps.SelectedItem = RFProcess.GetEpsProcess(faktor.ProcessIDs[1]);
			m_faktor = faktor;
			ShowParameters();
		}

		void SetProcess(int index, RFProcess process)
		{
			if (m_faktor == null || process == null) return;
			var ids = (string[])m_faktor.ProcessIDs.Clone();
			ids[index] = process.ID;
			m_faktor.ProcessIDs = ids;
			ShowParameters();
		}

		void ShowParameters()
		{
			m_lines.Clear();
			m_single.CancelEdit(); // an entry that did not parse is dropped (Mono keeps its cell in edit mode)
			m_vector.CancelEdit(); // (Mono's grid cleared under it throws in its CellLeave)
			m_single.Rows.Clear();
			m_vector.Rows.Clear();
			var chain = m_faktor.Chain;
			m_faktor.LockUpdate(true); // the defaults of parameters not set yet change nothing
			chain.Validate(m_faktor.Parameter);
			m_faktor.LockUpdate(false);
			chain.AddParameter(this, m_faktor, StartYear);
			m_lines.SetParamSet(m_faktor.Parameter);
		}

		public void AddSingle(RFParamControl control) => m_lines.Add(m_single, 0, control);
		public void AddVector(RFParamControl control, int StartYear) => m_lines.Add(m_vector, StartYear, control);
	}
}
