using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The risk folder tree after a bulk insert; a strategy's child page left before the strategy page was shown.</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void FileGenerateRisk_ShowsTheRisksInTheRiskTree() => F.Run(typeof(StratNavCommandTests), nameof(GeneratedRisksInTree_));
		static void GeneratedRisksInTree_()
		{
			NewDocument();
			P.Select("Risiken");
			Assert.Empty(P.Command("FileGenerateRisk"));
			var root = P.Ui(() => P.Window.TreeView1.Nodes.Cast<TreeNode>().SelectMany(Nodes).OfType<norlebex.Risiken.Forms.RiskFolderNode>().First());
			Assert.Equal(P.Ui(() => Doc.Risikoinventar().Risiken.Length), P.Ui(() => Nodes(root).OfType<norlebex.Risiken.IRisikoChild>().Select(c => c.Risiko).Distinct().Count()));
		}

		[Fact]
		public void StrategyChildPage_LeftBeforeTheStrategyPageWasShown() => F.Run(typeof(StratNavCommandTests), nameof(StrategyChild_));
		static void StrategyChild_()
		{
			NewDocument();
			int before = P.Rec.Errors.Count;
			P.Ui(() => { var s = P.Window.TreeView1.Nodes.Cast<TreeNode>().SelectMany(Nodes).OfType<norlebex.StraPos.StrategieNode>().First(); s.TreeView.SelectedNode = s.Nodes[0]; Application.DoEvents(); });
			P.Select("Strategische Positionierung");
			Assert.Empty(P.Rec.Errors.Skip(before).Select(e => e.ToString()));
		}
	}
}
