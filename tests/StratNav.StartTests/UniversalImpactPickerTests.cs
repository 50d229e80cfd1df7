using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>"Universelle Wirkung" offers the change positions by their labels, the node names stay the positions' names.</summary>
		[Fact]
		public void UniversalImpact_ThePickerListsLabels() => F.Run(typeof(StratNavCommandTests), nameof(UniversalImpactPicker_));
		static void UniversalImpactPicker_()
		{
			NewDocument();
			P.Select("Universelle Wirkung");
			var nodes = P.Ui(() =>
			{
				var form = ProgramHost.All(P.Window).OfType<norlebex.Risiken.FormUniversalImpact>().Single();
				var tree = (Evdavik.Aggr.TreeHelper.TreeEditorElement)typeof(norlebex.Risiken.FormUniversalImpact).GetField("m_tree", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
				return tree.TreeView.Nodes.Cast<TreeNode>().Select(n => (n.Name, n.Text)).ToList();
			});
			Assert.Contains(("AbgaengeAV", "Abgänge Anlagevermögen"), nodes);
		}

		/// <summary>The target grid shows only its three columns, and a new document's second target (eigenkapitalwirtschaftlichbereinigt, Less) by the labels its columns list, not by its keys.</summary>
		[Fact]
		public void UniversalImpact_TheTargetGridShowsLabels() => F.Run(typeof(StratNavCommandTests), nameof(UniversalImpactTargets_));
		static void UniversalImpactTargets_()
		{
			NewDocument();
			P.Select("Universelle Wirkung");
			P.Ui(() =>
			{
				var grid = ProgramHost.All(P.Window).OfType<Telerik.WinControls.UI.RadGridView>().Single();
				Assert.Equal(new[] { "Zielposition", "Verletzung", "Grenzwert" }, grid.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText));
				Assert.Equal("Finanzrating (Ratingklasse)", grid[0, 0].FormattedValue);
				Assert.Equal("Wirtschaftliches Eigenkapital (bereinigt)", grid[0, 1].FormattedValue);
				Assert.Equal("weniger", grid[1, 1].FormattedValue); // Unimpact.Weniger
			});
		}
	}
}
