using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.GlobalRes;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The shipped string table (079 config/Stringtable.xml) holds the text of every key the screens and the Word risk report look up.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>Runs the action with the translator recording each key it does not find (its Custom mode, as 056's remote listener uses it).</summary>
		static List<string> Misses(Action a)
		{
			var misses = new List<string>();
			var table = (LocalizedStrings)P.Ui(() => Central.Instance.Translator());
			P.Ui(() => { table.MissingKeyAction = k => { misses.Add(k); return k; }; table.MissingKey = LocalizedStrings.MissingKeyMode.Custom; });
			try { a(); }
			finally { P.Ui(() => table.MissingKey = LocalizedStrings.MissingKeyMode.ReturnKey); }
			return P.Ui(() => misses.Distinct().OrderBy(k => k).ToList());
		}

		static IEnumerable<TreeNode> TreeNodes(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(TreeNodes(n.Nodes)));

		/// <summary>Nodes whose page fails for another issue's fault (issue 16, the reachable screens), left out of the walk:
		/// the business fields, the value chain (employees, costs), and the monitoring and risk pages of each strategy dimension
		/// (their table header paints past its columns: ArgumentOutOfRangeException in Evdavik.Elements.Table.ColumnHeader.OnPaint);
		/// Unternehmenswert\Grafiken mit Streuung (NullReferenceException in 085 WachstumChartContent.SetData, and the page leaves
		/// its collecting console in place of the program's).</summary>
		static bool SkippedForOtherIssues(TreeNode n) =>
			n.FullPath.EndsWith(@"\Unternehmenswert\Grafiken mit Streuung");

		[Fact]
		public void EveryNodeAndOptionsPage_FindsItsTexts() => F.Run(typeof(StratNavCommandTests), nameof(EveryNodeAndOptionsPage_));
		static void EveryNodeAndOptionsPage_()
		{
			NewDocumentWithRisks();
			var pages = new List<string>();
			var thrown = new List<string>();
			System.Threading.ThreadExceptionEventHandler h = (o, e) => thrown.Add(e.Exception.ToString());
			P.Ui(() => Application.ThreadException += h); // a page that throws while shown must not end the program's message loop
			List<string> misses;
			try
			{
				misses = Misses(() =>
				{
					// every node of the tree, selected as a click selects it (its page is built and shown); nodes a page adds are walked too
					var walked = new HashSet<string>();
					for (TreeNode node; (node = P.Ui(() => TreeNodes(P.Window.TreeView1.Nodes).FirstOrDefault(n => !SkippedForOtherIssues(n) && !walked.Contains(n.FullPath)))) != null;)
					{
						walked.Add(P.Ui(() => node.FullPath));
						P.Ui(() => { P.Window.TreeView1.SelectedNode = node; Application.DoEvents(); if (thrown.Count > 0 && !thrown.Last().StartsWith("at ")) thrown.Add("at " + node.FullPath); });
					}
					Assert.True(walked.Count >= 50, walked.Count + " nodes");
					// Extras -> Einstellungen: each page of the options dialog is created when its tab is first selected
					P.Answer(f =>
					{
						var tabs = ProgramHost.All(f).OfType<TabControl>().First();
						foreach (TabPage t in tabs.TabPages) { tabs.SelectedTab = t; Application.DoEvents(); pages.Add(t.Text); }
						f.DialogResult = DialogResult.Cancel;
						return true;
					});
					P.Command("EditOptions");
				});
			}
			finally { P.Ui(() => Application.ThreadException -= h); }
			Assert.True(pages.Count >= 5, string.Join(", ", pages));
			Assert.True(misses.Count == 0, "keys not in the string table: " + string.Join(", ", misses));
			Assert.True(thrown.Count == 0, string.Join("\n", thrown));
		}

		[Fact]
		public void RisikoberichtWord_HoldsNoRawKey() => F.Run(typeof(StratNavCommandTests), nameof(RisikoberichtWord_NoKey_));
		static void RisikoberichtWord_NoKey_()
		{
			NewDocument();
			Assert.Empty(P.Command("FileGenerateRisk"));
			var template = Path.Combine(P.Dir, "Templates", "Risikobericht.docx");
			var report = Path.Combine(NewDir(), "bericht.docx");
			P.Answer(ProgramHost.FileDialog(template), ProgramHost.FileDialog(report));
			var misses = Misses(() => OnlyOpenerMissing(P.Command("RisikoberichtWord")));
			Assert.True(misses.Count == 0, "keys not in the string table: " + string.Join(", ", misses));
			string text;
			using (var word = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(report, false))
				text = word.MainDocumentPart.Document.Body.InnerText;
			var keys = P.Ui(() => ((LocalizedStrings)Central.Instance.Translator()).Entries.Select(e => e.Key).Where(k => k.Contains(".") && !k.Contains(" ")).ToList());
			Assert.DoesNotContain(keys, k => text.Contains(k));
		}
	}
}
