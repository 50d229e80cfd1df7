/*
 * Tests that open pages under Risikokompass\Unternehmensanalyse in the program's tree and check
 * what they show against the document. Each test builds a document with data, notes how many
 * errors the recorder holds, opens pages through Open, and then asserts that no errors were added.
 * Open walks every tree node recursively, selects the one whose full path matches, and checks that
 * it became the current node. All UI work runs through P.Ui, and each test runs through the shared
 * fixture's Run.
 */
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Elements.Table;
using Evdavik.Nodes;
using norlebex.GFAnalyse;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Pages of Risikokompass\Unternehmensanalyse, opened from the shipped tree.</summary>
	[Collection("Program")]
	public class UnternehmensanalyseTests
	{
		readonly ProgramFixture F;
		public UnternehmensanalyseTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>
		/// The path is relative to Risikokompass\Unternehmensanalyse, and First throws if no
		/// FormNode has it. DoEvents lets the selection's handlers run before the current node is
		/// checked.
		/// </summary>
		static Control Open(string path) => P.Ui(() =>
		{
			var node = All(P.Window.TreeView1.Nodes).OfType<FormNode>().First(n => n.FullPath == @"Risikokompass\Unternehmensanalyse\" + path);
			P.Window.TreeView1.SelectedNode = node;
			Application.DoEvents();
			Assert.Same(node, P.Program.CurrentNode);
			return node.control();
		});
		/// <summary>
		/// Lists the nodes depth-first, each node before its descendants, at any depth.
		/// </summary>
		static System.Collections.Generic.IEnumerable<TreeNode> All(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(All(n.Nodes)));

		/// <summary>The value chain's assessment column shows each stage's computed verdict (its column names the method BeurteilungsText).</summary>
		[Fact]
		public void ValueChain_ShowsTheAssessment() => F.Run(typeof(UnternehmensanalyseTests), nameof(ValueChain_));
		static void ValueChain_()
		{
			TreeWalkTests.DocumentWithData();
			var stufe = P.Ui(() => Doc.Get<Wertschoepfungskette>(UP.Wertschoepfungskette).m_list[0]);
			// Sets the first stage's values before the page is opened, so the page builds its
			// cells from them.
			P.Ui(() => { stufe.relevanz = 3; stufe.bewertung = 1; });
			// Only errors after this count are new, and Skip(errors) puts just those into the
			// failure message.
			var errors = P.Rec.Errors.Count;
			var page = Open("Wertschöpfungskette");
			Assert.True(P.Rec.Errors.Count == errors, string.Join("\n", P.Rec.Errors.Skip(errors)));
			// The fifth cell of the first row of the page's first HeadedTable.
			var shown = P.Ui(() => ProgramHost.All(page).OfType<HeadedTable>().First().matrix[0, 4].Value);
			Assert.Equal(P.Ui(() => stufe.BeurteilungsText()), shown);
			Assert.NotEqual("", shown);
		}

		/// <summary>An industry questionnaire page has a row per business field and shows the document's answers.</summary>
		[Fact]
		public void IndustryQuestions_ShowTheAnswersPerBusinessField() => F.Run(typeof(UnternehmensanalyseTests), nameof(IndustryQuestions_));
		static void IndustryQuestions_()
		{
			TreeWalkTests.DocumentWithData();
			var sgf = P.Ui(() => Doc.Get(GFExtension.SGF)._items.First().index);
			var errors = P.Rec.Errors.Count;
			var page = Open(@"Geschäftsfelder\Branchenattraktivität\Markt");
			var frage = P.Ui(() => ProgramHost.All(page).OfType<norlebex.GFAnalyse.forms.BranchenFrage>().First());
			Assert.True(P.Rec.Errors.Count == errors, string.Join("\n", P.Rec.Errors.Skip(errors)));
			// Moves away before the answer is set, so reopening the Markt page shows it again
			// through the control found the first time.
			Open("Geschäftsfelder");
			P.Ui(() => Doc.Get<BranchenRating>(GFExtension.Branchenrating).SetOption(sgf, frage.number, 2));
			Open(@"Geschäftsfelder\Branchenattraktivität\Markt");
			Assert.True(P.Rec.Errors.Count == errors, string.Join("\n", P.Rec.Errors.Skip(errors)));
			Assert.Equal(2, P.Ui(() => frage.GetValue(sgf)));
		}

		/// <summary>Leaving an analysis of the business fields whose input page was never shown keeps the business fields
		/// (leaving a node saves its parents too).</summary>
		[Fact]
		public void LeavingAnAnalysis_KeepsTheBusinessFields() => F.Run(typeof(UnternehmensanalyseTests), nameof(LeavingAnAnalysis_));
		static void LeavingAnAnalysis_()
		{
			TreeWalkTests.DocumentWithData();
			var names = P.Ui(() => Doc.Get(GFExtension.SGF)._items.Select(s => s.lang).ToList());
			var errors = P.Rec.Errors.Count;
			// Leaves Status-Quo for another page; the business fields' names must come through
			// unchanged.
			Open(@"Geschäftsfelder\Status-Quo");
			Open("Selbsteinschätzung");
			Assert.True(P.Rec.Errors.Count == errors, string.Join("\n", P.Rec.Errors.Skip(errors)));
			Assert.Equal(names, P.Ui(() => Doc.Get(GFExtension.SGF)._items.Select(s => s.lang).ToList()));
		}
	}
}
