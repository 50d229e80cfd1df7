using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Nodes;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The program started with the second shipped configuration (StratNav2.dat, packed from 079_StratNav/config2).</summary>
	public class ProgramFixture2 : ProgramFixture { public ProgramFixture2() : base("StratNav2.dat") { } }

	[CollectionDefinition("Program2")]
	public class ProgramCollection2 : ICollectionFixture<ProgramFixture2> { }

	/// <summary>The program started with the third shipped configuration (StratNav3.dat, packed from 079_StratNav/config3).</summary>
	public class ProgramFixture3 : ProgramFixture { public ProgramFixture3() : base("StratNav3.dat") { } }

	[CollectionDefinition("Program3")]
	public class ProgramCollection3 : ICollectionFixture<ProgramFixture3> { }

	/// <summary>Every node of each shipped configuration's tree, selected as the user selects it, on a document with data.</summary>
	[Collection("Program")]
	public class TreeWalkTests
	{
		readonly ProgramFixture F;
		public TreeWalkTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Node types (AppNode ID, or the class of a node the code creates) whose page is not walked, and why.</summary>
		static readonly Dictionary<string, string> Skip = new Dictionary<string, string>
		{
			// Mono has no MS Chart and no WPF (README)
			["WPFFindings"] = "Mono", ["WPFFindingsJA"] = "Mono", ["WPFHistogramCompare"] = "Mono", ["WPFRangeCompare"] = "Mono", ["WPFSensitivity"] = "Mono",
			["WPFTrendcharts"] = "Mono", ["WPFChartSettings"] = "Mono",
			["Bewertungsreport"] = "Mono", ["WindNavigator"] = "Mono", ["SENSAN"] = "Mono", ["MSTrendChart"] = "Mono", ["BewertungsreportWACC"] = "Mono",
			["BewertungsreportRisikoprofil"] = "Mono", ["BewertungsreportSAQ"] = "Mono", ["Investigate"] = "Mono",
		};

		[Fact]
		public void EveryNodeOfTheShippedTreeShowsItsPage() => F.Run(typeof(TreeWalkTests), nameof(Walk_));
		static void Walk_()
		{
			DocumentWithData();
			Walk();
		}

		/// <summary>A saved document opens with its risks, each with its pages; "Neues Risiko" adds one.</summary>
		[Fact]
		public void NewRisk_GetsTheRisksPages_ASavedDocumentOpensWithItsRisks() => F.Run(typeof(TreeWalkTests), nameof(NewRisk_));
		static void NewRisk_()
		{
			DocumentWithData();
			// a saved document with risks opens with them, each with its pages
			SaveAndOpen();
			P.Select("Risiken");
			var folder = P.Ui(() => (norlebex.Risiken.Forms.RiskFolderNode)P.Program.CurrentNode);
			var risks = P.Ui(() => Doc.Risikoinventar().Risiken.Length);
			Assert.Equal(risks, P.Ui(() => folder.Nodes.Cast<TreeNode>().Count(n => n is norlebex.Risiken.IRisikoChild && n.Nodes.Count == 4)));
			// "Neues Risiko" on the Risiken page: a new node with the risk's pages
			var errors = P.Rec.Errors.Count;
			P.Ui(() => { ((norlebex.Risiken.Forms.FormKategoryRoot)folder.control()).EditControl.NewRisiko.PerformClick(); Application.DoEvents(); });
			Assert.Equal(errors, P.Rec.Errors.Count);
			Assert.Equal(risks + 1, P.Ui(() => folder.Nodes.Count));
			Assert.Equal(4, P.Ui(() => folder.Nodes[risks].Nodes.Count));
			// the risks' pages show
			Walk(@"Risikokompass\Risiken");
		}

		/// <summary>A new document with statements (one actual, one plan year), the generated risks (in the risk catalogues and the
		/// risk folder), a credit where the document has the credit mirror and a property where it has the real-estate model.</summary>
		internal static void DocumentWithData()
		{
			P.Rec.Reply = ConsoleResult.No;
			var ee = P.Command("FileNew");
			Assert.Empty(ee.SelectMany(e => e.Message.Split('\n')).Where(l => l.Trim().Length > 0 && !NoWpf(l)));
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Ui(() =>
			{
				if (Doc.Member.ContainsKey(norlebex.KreditSpiegel.KS.Kredite.ID)) { var kr = norlebex.KreditSpiegel.KSSetup.CreateDispo(); Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kr); kr.OnActivate(); }
				if (Doc.Member.ContainsKey("NORLEBEX.IMMO")) ImmoSimulationTests.Property(Doc.PlanJahresabschluesse()[0].startdate);
			});
		}

		static void SaveAndOpen()
		{
			var file = Path.Combine(Path.GetTempPath(), "treewalk-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".riko");
			P.Ui(() => NavBase.Program.CurrentDocumentInformation.CurrentFileInfo = new FileInfo(file));
			Assert.Empty(P.Command("FileSave"));
			var ee = P.Command("FileNew");
			P.Answer(ProgramHost.FileDialog(file));
			ee.AddRange(P.Command("FileOpen"));
			Assert.Empty(ee.SelectMany(e => e.Message.Split('\n')).Where(l => l.Trim().Length > 0 && !NoWpf(l)));
		}

		/// <summary>The innermost exception's type, message and where it was thrown.</summary>
		static string Brief(Exception e)
		{
			while (e.InnerException != null) e = e.InnerException;
			return e.GetType().Name + ": " + e.Message.Split('\n')[0] + " at " + string.Join(" < ", (e.StackTrace ?? "").Split('\n').Where(l => !l.Contains(" System.")).Take(3).Select(l => l.Trim()));
		}

		/// <summary>Mono has no WPF: the 089 module does not load, so its nodes (WPF...) are not created (README).</summary>
		static bool NoWpf(string error) => Type.GetType("Mono.Runtime") != null && error.StartsWith("NodeType WPF") && error.EndsWith(" not found");

		static IEnumerable<TreeNode> All(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(All(n.Nodes)));

		/// <summary>Selects every node of the tree (nodes a page adds are walked too); fails with every node whose selection reported an error or whose page shows nothing.</summary>
		internal static void Walk(string under = "")
		{
			var seen = new HashSet<string>();
			var failures = new List<string>();
			// an exception in the page's later events (layout, paint) goes to the message loop: recorded, not ending the program
			System.Threading.ThreadExceptionEventHandler loop = (s, e) => P.Rec.Errors.Add(e.Exception);
			P.Ui(() => Application.ThreadException += loop);
			for (int count = 0; count < 3000; count++)
			{
				var node = P.Ui(() => All(P.Window.TreeView1.Nodes).OfType<FormNode>().FirstOrDefault(n => n.FullPath.StartsWith(under) && !seen.Contains(n.FullPath)));
				if (node == null) break;
				var (path, type) = P.Ui(() => (node.FullPath, node.NodeName ?? node.GetType().Name));
				seen.Add(path);
				if (Skip.TryGetValue(type, out var why) && (why != "Mono" || Type.GetType("Mono.Runtime") != null)) continue;
				var errors = P.Rec.Errors.Count;
				string shown = null;
				try
				{
					shown = P.Ui(() =>
					{
						P.Window.TreeView1.SelectedNode = node;
						Application.DoEvents();
						if (P.Program.CurrentNode != node) return "not selected";
						var c = node.control();
						if (c == null || c.Parent == null || !c.Visible) return "no page";
						if (c.Controls.Count == 0 && c.GetType().Namespace.StartsWith("System.Windows.Forms")) return "empty page";
						return null;
					});
				}
				catch (Exception ex) { shown = Brief(ex); }
				var reported = P.Rec.Errors.Skip(errors).Select(Brief).ToList();
				if (shown != null || reported.Count > 0)
					failures.Add(type + " (" + path + "): " + string.Join(" | ", new[] { shown }.Concat(reported).Where(x => x != null)));
			}
			P.Ui(() => Application.ThreadException -= loop);
			Assert.True(failures.Count == 0, failures.Count + " nodes fail:\n" + string.Join("\n", failures));
		}
	}

	/// <summary>The second shipped configuration's tree (the modules whose extensions clash with the first one's).</summary>
	[Collection("Program2")]
	public class TreeWalkTests2
	{
		readonly ProgramFixture2 F;
		public TreeWalkTests2(ProgramFixture2 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheSecondTreeShowsItsPage() => F.Run(typeof(TreeWalkTests2), nameof(Walk_));
		static void Walk_()
		{
			TreeWalkTests.DocumentWithData();
			// the holding pages read a subsidiary: the document itself, saved
			var file = HoldingCommandTests.SaveAs();
			ProgramHost.Current.Ui(() => ((norlebex.Holding.HoldingData)NavBase.Program.CurrentDocument["VC.Holding"]).affiliates.AddNew().Filename = file);
			TreeWalkTests.Walk();
		}
	}

	/// <summary>The third shipped configuration's tree (Immo, KxKreditrahmen, FNav).</summary>
	[Collection("Program3")]
	public class TreeWalkTests3
	{
		readonly ProgramFixture3 F;
		public TreeWalkTests3(ProgramFixture3 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheThirdTreeShowsItsPage() => F.Run(typeof(TreeWalkTests3), nameof(Walk_));
		static void Walk_()
		{
			TreeWalkTests.DocumentWithData();
			TreeWalkTests.Walk();
		}
	}

	/// <summary>The program started with the fourth shipped configuration (StratNav4.dat, packed from 079_StratNav/config4).</summary>
	public class ProgramFixture4 : ProgramFixture { public ProgramFixture4() : base("StratNav4.dat") { } }

	[CollectionDefinition("Program4")]
	public class ProgramCollection4 : ICollectionFixture<ProgramFixture4> { }

	/// <summary>The fourth shipped configuration's tree (KxKreditrahmen without the credit mirror and the valuation).</summary>
	[Collection("Program4")]
	public class TreeWalkTests4
	{
		readonly ProgramFixture4 F;
		public TreeWalkTests4(ProgramFixture4 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheFourthTreeShowsItsPage() => F.Run(typeof(TreeWalkTests4), nameof(Walk_));
		internal static void Walk_()
		{
			TreeWalkTests.DocumentWithData();
			TreeWalkTests.Walk();
		}
	}

	/// <summary>The program started with the fifth shipped configuration (StratNav5.dat, packed from 079_StratNav/config5).</summary>
	public class ProgramFixture5 : ProgramFixture { public ProgramFixture5() : base("StratNav5.dat") { } }

	[CollectionDefinition("Program5")]
	public class ProgramCollection5 : ICollectionFixture<ProgramFixture5> { }

	/// <summary>The fifth shipped configuration's tree (the Dravonix frame, its catalogues and the asset inventory).</summary>
	[Collection("Program5")]
	public class TreeWalkTests5
	{
		readonly ProgramFixture5 F;
		public TreeWalkTests5(ProgramFixture5 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheFifthTreeShowsItsPage() => F.Run(typeof(TreeWalkTests4), nameof(TreeWalkTests4.Walk_));
	}

	/// <summary>The program started with the sixth shipped configuration (StratNav6.dat, packed from 079_StratNav/config6).</summary>
	public class ProgramFixture6 : ProgramFixture { public ProgramFixture6() : base("StratNav6.dat") { } }

	[CollectionDefinition("Program6")]
	public class ProgramCollection6 : ICollectionFixture<ProgramFixture6> { }

	/// <summary>The sixth shipped configuration's tree (the wind park with its simulation).</summary>
	[Collection("Program6")]
	public class TreeWalkTests6
	{
		readonly ProgramFixture6 F;
		public TreeWalkTests6(ProgramFixture6 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheSixthTreeShowsItsPage() => F.Run(typeof(TreeWalkTests4), nameof(TreeWalkTests4.Walk_));
	}

	/// <summary>The program started with the seventh shipped configuration (StratNav7.dat, packed from 079_StratNav/config7).</summary>
	public class ProgramFixture7 : ProgramFixture { public ProgramFixture7() : base("StratNav7.dat") { } }

	[CollectionDefinition("Program7")]
	public class ProgramCollection7 : ICollectionFixture<ProgramFixture7> { }

	/// <summary>The seventh shipped configuration's tree (the survey with the project rating).</summary>
	[Collection("Program7")]
	public class TreeWalkTests7
	{
		readonly ProgramFixture7 F;
		public TreeWalkTests7(ProgramFixture7 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheSeventhTreeShowsItsPage() => F.Run(typeof(TreeWalkTests4), nameof(TreeWalkTests4.Walk_));
	}
}

namespace StratNav.Tests
{
	/// <summary>The program started with the eighth shipped configuration (StratNav8.dat, packed from 079_StratNav/config8).</summary>
	public class ProgramFixture8 : ProgramFixture { public ProgramFixture8() : base("StratNav8.dat") { } }

	[CollectionDefinition("Program8")]
	public class ProgramCollection8 : ICollectionFixture<ProgramFixture8> { }

	/// <summary>The eighth shipped configuration's tree (the holding's consolidated run).</summary>
	[Collection("Program8")]
	public class TreeWalkTests8
	{
		readonly ProgramFixture8 F;
		public TreeWalkTests8(ProgramFixture8 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheEighthTreeShowsItsPage() => F.Run(typeof(TreeWalkTests2), "Walk_");
	}

	/// <summary>The program started with the ninth shipped configuration (StratNav9.dat, packed from 079_StratNav/config9).</summary>
	public class ProgramFixture9 : ProgramFixture { public ProgramFixture9() : base("StratNav9.dat") { } }

	[CollectionDefinition("Program9")]
	public class ProgramCollection9 : ICollectionFixture<ProgramFixture9> { }

	/// <summary>The ninth shipped configuration's tree (the financial navigator's run of the bundles).</summary>
	[Collection("Program9")]
	public class TreeWalkTests9
	{
		readonly ProgramFixture9 F;
		public TreeWalkTests9(ProgramFixture9 f) { F = f; }

		[Fact]
		public void EveryNodeOfTheNinthTreeShowsItsPage() => F.Run(typeof(TreeWalkTests4), nameof(TreeWalkTests4.Walk_));
	}
}
