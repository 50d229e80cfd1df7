/*
 * Checks the credit list's "Neu" menu on a new document. The test builds the menu from the visible
 * credit list form's private credit-type array and the document's credit inventory, then clicks
 * "Tilgungskredit". It expects five menu items, and the click must add one credit to the inventory
 * and one child node under the selected tree node.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using norlebex.KreditSpiegel;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>The credit mirror's "Neu" menu offers the credit types its node names (switch Kredittypen) and adds the chosen one.</summary>
		[Fact]
		public void Kreditspiegel_NewCreditMenu_AddsTheChosenCredit() => F.Run(typeof(StratNavCommandTests), nameof(NewCredit_));
		static void NewCredit_()
		{
			NewDocument();
			P.Select("Kreditspiegel");
			var node = P.Program.CurrentNode;
			var titles = P.Ui(() =>
			{
				var form = ProgramHost.All(P.Window).OfType<FormKredite>().Single(f => f.Visible);
				// The credit types are read by reflection from the form's private field
				// "m_neuekredite", so renaming that field breaks this test at run time rather than
				// at compile time.
				var menu = new MenuKredite((MenuKredit[])typeof(FormKredite).GetField("m_neuekredite", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form), Doc.Get(KS.Kredite));
				var items = menu.ContextMenu.MenuItems.Cast<MenuItem>().ToList();
				items.Single(i => i.Text == "Tilgungskredit").PerformClick();
				Application.DoEvents();
				return items.Select(i => i.Text).ToList();
			});
			// Exactly one credit and one child node after a single click means the click must add
			// neither nothing nor two of either.
			Assert.Equal(5, titles.Count);
			Assert.Single(P.Ui(() => Doc.Get(KS.Kredite).kredite));
			Assert.Equal(1, P.Ui(() => node.Nodes.Count));
		}
	}
}
