using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>New rows of bound grids and refused numbers, typed as a user does (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		static void Return(Control c)
		{
			var m = Message.Create(c.Handle, 0x100, (System.IntPtr)System.Windows.Forms.Keys.Return, System.IntPtr.Zero); // WM_KEYDOWN
			c.PreProcessMessage(ref m);
		}

		/// <summary>Einstellungen, "Kostenstruktur": a position typed into the new row and ended with Return is kept without an error (Mono's
		/// grid threw ArgumentOutOfRangeException and lost the row); a click into the next new row, left without typing, adds nothing.</summary>
		[Fact]
		public void Kostenstruktur_ATypedPositionIsKept_AnUntouchedNewRowAddsNothing() => F.Run(typeof(StratNavCommandTests), nameof(Kostenstruktur_));
		static void Kostenstruktur_()
		{
			NewDocument();
			var before = P.Rec.Errors.Count;
			string[] Labels() => P.Ui(() => ((norlebex.Wind.Windpark)Doc["NORLEBEX.Wind"]).kostenstruktur.positionen.Select(k => k.label).ToArray());
			var labels = Labels();
			System.Exception error = null;
			P.Answer(f =>
			{
				var page = ProgramHost.All(f).OfType<TabPage>().First(t => t.Text == "Kostenstruktur");
				((TabControl)page.Parent).SelectedTab = page;
				var grid = ProgramHost.All(page).OfType<DataGridView>().Single();
				try
				{
					grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells[0];
					grid.BeginEdit(true);
					grid.EditingControl.Text = "Versicherung";
					Return(grid.EditingControl);
					grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells[0]; // a click into the new row (Return moved there)
					grid.CurrentCell = grid.Rows[0].Cells[1]; // and out of it
				}
				catch (System.Exception e) { error = e; }
				return ProgramHost.Press(f, "OK") || ProgramHost.Press(f);
			});
			Assert.Empty(P.Command("EditOptions"));
			Assert.Null(error);
			Assert.Equal(before, P.Rec.Errors.Count);
			Assert.Equal(labels.Concat(new[] { "Versicherung" }), Labels());
		}

		/// <summary>Kreditspiegel, a new annuity loan: "Nominal" 100000, then "abc" (refused, marked on the box): the credit keeps 100000
		/// (it took the refused text's NaN).</summary>
		[Fact]
		public void Kreditspiegel_ARefusedNominalKeepsTheNominal() => F.Run(typeof(StratNavCommandTests), nameof(RefusedNominal_));
		static void RefusedNominal_()
		{
			NewDocument();
			P.Select("Kreditspiegel");
			NewCredit("Annuitätenkredit");
			P.Ui(() =>
			{
				var page = ProgramHost.All(P.Window).OfType<norlebex.KreditSpiegel.FormKredit>().Single(f => f.Visible);
				var box = ProgramHost.All(page).OfType<Evdavik.BaseCtrl.DoubleBox>().Single(x => x.Name == "Nominal");
				foreach (var text in new[] { "100000", "abc" }) { box.Text = text; Validate(box); }
			});
			Assert.Equal(100000, P.Ui(() => Doc.Get(norlebex.KreditSpiegel.KS.Kredite).kredite.Single().nominal));
		}
	}
}
