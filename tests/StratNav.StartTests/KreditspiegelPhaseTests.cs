using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using norlebex.KreditSpiegel;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>"Neu" → "Annuitätenkredit", then 100,000 at "5" % for 5 years on its page: the yearly rate is
		/// 100,000 · 0.05 / (1 − 1.05^−5) = 23,097.48, the first year's interest 5,000.</summary>
		[Fact]
		public void Kreditspiegel_AnnuityPage_GivesTheAnnuityOfTheRateEntered() => F.Run(typeof(StratNavCommandTests), nameof(Annuity_));
		static void Annuity_()
		{
			var rows = NewCreditRows("Annuitätenkredit", ("Nominal", "100000"), ("Nominalzins", "5"), ("Jahre", "5"));
			Assert.Equal(5, rows.Length);
			Assert.All(rows, r => Assert.Equal(23097.48, (double)r["Rate"], 2));
			Assert.Equal(5000, (double)rows[0]["Zinsaufwand"], 2);
		}

		/// <summary>A bullet loan ("Endfälliger Kredit") of 50,000 at "4" % for 3 years, interest each period: 2,000 interest a year.</summary>
		[Fact]
		public void Kreditspiegel_BulletLoanPage_TakesTheRateEntered() => F.Run(typeof(StratNavCommandTests), nameof(Bullet_));
		static void Bullet_()
		{
			var rows = NewCreditRows("Endfälliger Kredit", ("Nominal", "50000"), ("FlexZins", "4"), ("Jahre", "3"), ("RadioPeriode", ""));
			Assert.Equal(new[] { 2000.0, 2000, 2000 }, rows.Select(r => (double)r["Zinsaufwand"]));
		}

		/// <summary>A new document's credit of the "Neu" menu, entered on its page: the rows of its payments per credit period.</summary>
		static DataRow[] NewCreditRows(string type, params (string box, string text)[] entries)
		{
			NewDocument();
			P.Select("Kreditspiegel");
			var errors = P.Rec.Errors.Count;
			NewCredit(type);
			var rows = P.Ui(() =>
			{
				var page = ProgramHost.All(P.Window).OfType<FormKredit>().Single(f => f.Visible);
				foreach (var (box, text) in entries)
				{
					var c = ProgramHost.All(page).First(x => x.Name == box);
					if (c is NumericUpDown n) n.Value = decimal.Parse(text);
					else if (c is RadioButton r) r.Checked = true;
					else (c is norlebex.Divers.FlexZinsControl ? c.Controls.OfType<Evdavik.BaseCtrl.PercentBox>().Single() : c).Text = text;
					Application.DoEvents();
				}
				return ((DataView)((DataGrid)ProgramHost.All(page).Single(x => x.Name == "DataGrid1")).DataSource).Table.Rows.Cast<DataRow>().ToArray();
			});
			Assert.Equal(errors, P.Rec.Errors.Count);
			return rows;
		}

		/// <summary>Clicks the item of the "Neu" menu of the credit list shown (the menu its button opens).</summary>
		internal static void NewCredit(string type) => P.Ui(() =>
		{
			var list = ProgramHost.All(P.Window).OfType<FormKredite>().Single(f => f.Visible);
			object Field(string name) => typeof(FormKredite).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(list);
			new MenuKredite((MenuKredit[])Field("m_neuekredite"), (Kreditinventar)Field("m_ki")).ContextMenu.MenuItems.Cast<MenuItem>().Single(i => i.Text == type).PerformClick();
			Application.DoEvents();
		});
	}
}
