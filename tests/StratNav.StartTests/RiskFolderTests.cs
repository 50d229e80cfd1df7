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

		/// <summary>A folder dropped before the first risk goes after the last folder; deleting a folder deletes the risks of
		/// all its subfolders too.</summary>
		[Fact]
		public void RiskFolder_DropBeforeARisk_DeleteAFolder() => F.Run(typeof(StratNavCommandTests), nameof(FolderDropDelete_));
		static void FolderDropDelete_()
		{
			NewDocumentWithRisks();
			P.Select("Risiken");
			var root = P.Ui(() => (norlebex.Risiken.Forms.RiskFolderNode)P.Program.CurrentNode);
			P.Ui(() => { var edit = ProgramHost.All(Page()).OfType<norlebex.Risiken.Forms.FolderEditControl>().Single(); edit.NewFolder.PerformClick(); edit.NewFolder.PerformClick(); });
			var folders = P.Ui(() => root.Folder.Folder);
			Assert.Equal(2, folders.Length);
			// the first folder dropped before the first risk: after the last folder
			P.Ui(() => ((DDT.IDropTarget)root).ParentInsertChildBefore(new DDT.DropData(new norlebex.Risiken.Forms.moveablefeld(folders[0]), DragDropEffects.Move, root.Nodes[2])));
			Assert.Equal(new[] { folders[1], folders[0] }, P.Ui(() => root.Folder.Folder));
			// two levels of subfolders in the folder now first; one risk filed in the folder, one in the deeper subfolder
			var sub = new norlebex.Risiken.Forms.RiskFolder { label = "Unterordner", id = P.Ui(() => root.Root.GenerateID()) };
			var subsub = new norlebex.Risiken.Forms.RiskFolder { label = "Unterordner 2", id = P.Ui(() => root.Root.GenerateID()) };
			var ids = P.Ui(() => root.Folder.Risiken.Take(3).ToArray());
			P.Ui(() =>
			{
				folders[1].AddFolder(sub);
				sub.AddFolder(subsub);
				root.Folder.RemoveRisiko(ids[0]); folders[1].AddRisiko(ids[0]);
				root.Folder.RemoveRisiko(ids[1]); subsub.AddRisiko(ids[1]);
			});
			// the folder deleted on the root's page: its risk and the deeper subfolder's risk leave the inventory
			var reply = P.Rec.Reply;
			P.Rec.Reply = Evdavik.ConsoleResult.Yes;
			try
			{
				P.Ui(() =>
				{
					var button = ProgramHost.All(Page()).OfType<Evdavik.BaseCtrl.FlatButton<TreeNode>>().Single(b => b.data is norlebex.Risiken.Forms.RiskFolderNode f && f.Folder == folders[1]);
					var grid = (TableLayoutPanel)button.Parent;
					((Button)grid.GetControlFromPosition(grid.GetColumn(button) + 1, grid.GetRow(button))).PerformClick();
					Application.DoEvents();
				});
			}
			finally { P.Rec.Reply = reply; }
			Assert.Equal(new[] { folders[0] }, P.Ui(() => root.Folder.Folder));
			Assert.Null(P.Ui(() => Doc.Risikoinventar().RiskByID(ids[0])));
			Assert.Null(P.Ui(() => Doc.Risikoinventar().RiskByID(ids[1])));
			Assert.NotNull(P.Ui(() => Doc.Risikoinventar().RiskByID(ids[2])));
		}

		/// <summary>A category node of "Risikokatalog mit Kategorien" thrown away on a bulk change (a risk moved on the
		/// inventory page) takes no risk inserted after it.</summary>
		[Fact]
		public void RiskCatalogue_CategoryThrownAwayTakesNoNewRisk() => F.Run(typeof(StratNavCommandTests), nameof(CategoryThrownAway_));
		static void CategoryThrownAway_()
		{
			NewDocumentWithRisks();
			var old = P.Ui(() => P.Window.TreeView1.Nodes.Cast<TreeNode>().SelectMany(Nodes).OfType<norlebex.Risiken.RisikoKategorieNodeBase>().First());
			var risk = new teldarel.data.Risiko { titel = "Neu", cat = P.Ui(() => old.RisikoKategorie.sign) };
			P.Ui(() => { var ri = Doc.Risikoinventar(); ri.Swap(0, 1); ri.add(ref risk); });
			Assert.DoesNotContain(risk, P.Ui(() => old.Nodes.OfType<norlebex.Risiken.IRisikoChild>().Select(c => c.Risiko).ToArray()));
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
