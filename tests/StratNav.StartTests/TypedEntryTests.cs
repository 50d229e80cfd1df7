using System;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Evdavik.Services;
using teldarel.data;
using K = System.Windows.Forms.Keys; // the class has a method Keys

namespace StratNav.Tests
{
	/// <summary>Values typed into grids and duration boxes and left with Return, Tab or a click elsewhere reach the document.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A key pressed in the control (WM_KEYDOWN, as the keyboard gives it).</summary>
		static void Press(Control c, K key)
		{
			var m = Message.Create(c.Handle, 0x100, (IntPtr)key, IntPtr.Zero);
			c.PreProcessMessage(ref m);
			Application.DoEvents();
		}

		/// <summary>Types the text into the grid's cell and leaves it with the key, or with a click on the tree (Keys.None).</summary>
		static void TypeInto(DataGridView grid, DataGridViewCell cell, string text, K key)
		{
			grid.Focus();
			grid.CurrentCell = cell;
			grid.BeginEdit(true);
			grid.EditingControl.Text = text;
			if (key != K.None) Press(grid.EditingControl, key);
			else { P.Window.TreeView1.Focus(); Application.DoEvents(); }
		}

		/// <summary>The JA-Editor: 3333 typed into the plan year's revenue and Return, 1234 into material and Tab, 222 into staff and a click
		/// on the tree are the plan year's figures.</summary>
		[Fact]
		public void JAEditor_TypedValuesReachTheDocument() => F.Run(typeof(StratNavCommandTests), nameof(JAEditorTyped_));
		static void JAEditorTyped_()
		{
			Statement();
			P.Select("JA-Editor");
			var grid = P.Ui(() => ProgramHost.All(P.Window).OfType<Evdavik.TGV.TreeGridView>().Single(g => g.Visible));
			for (int i = 0; i < 50 && !(P.Ui(() => grid.Rows[0].Cells["J1"].Value) is double); i++) System.Threading.Thread.Sleep(100); // filled on its own thread
			var lines = new[] { ("Umsatz", 3333.0, K.Return), ("Material", 1234.0, K.Tab), ("Personal", 222.0, K.None) };
			foreach (var (line, value, key) in lines)
			{
				P.Ui(() => TypeInto(grid, grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells["Label"].Value == line).Cells["J1"], value.ToString(), key));
				System.Threading.Thread.Sleep(500); // as a user types the next: the stored value's refill of the columns (its own thread) has ended
			}
			Assert.Equal(lines.Select(l => l.Item2), P.Ui(() => lines.Select(l => Doc.PlanJahresabschluesse().letzter()[l.Item1]).ToArray()));
		}

		/// <summary>"Planannahmen der Risikofaktoren": 1,5 with Return, 2,25 with Tab, 0,75 with a click on the tree are the first three factors'
		/// assumptions for the plan year when the page is shown again.</summary>
		[Fact]
		public void RFPlanannahmen_TypedValuesAreKept() => F.Run(typeof(StratNavCommandTests), nameof(RFPlanannahmenTyped_));
		static void RFPlanannahmenTyped_()
		{
			NewDocument();
			P.Select("Planannahmen der Risikofaktoren");
			DataGridView Grid() => ProgramHost.All(P.Window).OfType<DataGridView>().Single(g => g.Visible);
			var values = new[] { (1.5, K.Return), (2.25, K.Tab), (0.75, K.None) };
			P.Ui(() =>
			{
				var grid = Grid();
				for (int i = 0; i < values.Length; i++) TypeInto(grid, grid[1, i], values[i].Item1.ToString(), values[i].Item2);
			});
			P.Select("JA-Editor");
			P.Select("Planannahmen der Risikofaktoren");
			Assert.Equal(values.Select(v => v.Item1), P.Ui(() => Enumerable.Range(0, values.Length).Select(i => (double)Grid()[1, i].Value).ToArray()));
		}

		/// <summary>"Risikofaktoren-Definition", the interest rate's σ: 0,35 left with Tab, then 0,45 left with a click on the tree, each is its σ.</summary>
		[Fact]
		public void RFDefinition_SigmaLeftWithTabIsKept() => F.Run(typeof(StratNavCommandTests), nameof(RFSigmaTab_));
		static void RFSigmaTab_()
		{
			NewDocument();
			P.Select("Risikofaktoren-Definition");
			foreach (var (sigma, key) in new[] { (0.35, K.Tab), (0.45, K.None) })
			{
				P.Ui(() =>
				{
					var grids = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().ToList();
					grids[0].CurrentCell = grids[0].Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Zins").Cells[0];
					var g = grids.Single(x => x.Columns.Contains("Wert"));
					TypeInto(g, g[0, 0], sigma.ToString(), key);
					grids[0].CurrentCell = grids[0][0, 1]; // another factor and back
					grids[0].CurrentCell = grids[0][0, 0];
				});
				Assert.Equal(sigma, P.Ui(() => Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario["Zins"].Parameter["sigma"]));
			}
		}

		/// <summary>An annuity loan's "Laufzeit": 4 typed into Jahre and Tab gives the end date four years on (the day before the start's
		/// fourth anniversary) and four years of payments.</summary>
		[Fact]
		public void Kreditspiegel_DurationLeftWithTabGivesItsEnd() => F.Run(typeof(StratNavCommandTests), nameof(DurationTab_));
		static void DurationTab_()
		{
			NewDocument();
			P.Select("Kreditspiegel");
			NewCredit("Annuitätenkredit");
			var (start, end, rows) = P.Ui(() =>
			{
				var page = ProgramHost.All(P.Window).OfType<norlebex.KreditSpiegel.FormKredit>().Single(f => f.Visible);
				var duration = ProgramHost.All(page).OfType<norlebex.Divers.DurationControl>().First(d => d.Visible);
				var years = ProgramHost.All(duration).OfType<NumericUpDown>().Single(n => n.Name == "Jahre");
				var text = years.Controls.OfType<TextBox>().Single();
				years.Focus();
				text.SelectAll();
				text.Text = "4";
				Press(text, K.Tab);
				var grid = (DataGrid)ProgramHost.All(page).Single(x => x.Name == "DataGrid1");
				return (duration.StartReference, ProgramHost.All(duration).OfType<DateTimePicker>().Single().Value, ((System.Data.DataView)grid.DataSource).Count);
			});
			Assert.Equal(start.AddYears(4).AddDays(-1), end);
			Assert.Equal(4, rows);
		}
	}
}
