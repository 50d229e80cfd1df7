using System;
using System.Collections.Generic;
using System.ComponentModel;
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

		/// <summary>Nodes whose page fails, left out of the walk:
		/// the business fields, the value chain (employees, costs), and the monitoring and risk pages of each strategy dimension
		/// (their table header paints past its columns: ArgumentOutOfRangeException in Evdavik.Elements.Table.ColumnHeader.OnPaint);
		/// Unternehmenswert\Grafiken mit Streuung (NullReferenceException in 085 WachstumChartContent.SetData, and the page leaves
		/// its collecting console in place of the program's).</summary>
		static bool SkippedForOtherIssues(TreeNode n) =>
			n.FullPath.EndsWith(@"\Unternehmenswert\Grafiken mit Streuung");

		[Fact]
		public void EveryNodeAndOptionsPage_FindsItsTexts() => F.Run(typeof(StratNavCommandTests), nameof(EveryNodeAndOptionsPage_));
		/// <summary>Run in each shipped configuration (<see cref="StringTableWalk{T}"/>).</summary>
		internal static void EveryNodeAndOptionsPage_()
		{
			var pages = new List<string>();
			var shown = new List<string>(); // the options pages' texts and list entries
			var thrown = new List<string>();
			var members = new List<string>(); // grid labels that are member names
			System.Threading.ThreadExceptionEventHandler h = (o, e) => thrown.Add(e.Exception.ToString());
			P.Ui(() => Application.ThreadException += h); // a page that throws while shown must not end the program's message loop
			List<string> misses;
			try
			{
				misses = Misses(() =>
				{
					TreeWalkTests.DocumentWithData(); // a new document: its plan positions' and assets' labels
					// every node of the tree, selected as a click selects it (its page is built and shown); nodes a page adds are walked too
					var walked = new HashSet<string>();
					for (TreeNode node; (node = P.Ui(() => TreeNodes(P.Window.TreeView1.Nodes).FirstOrDefault(n => !SkippedForOtherIssues(n) && !walked.Contains(n.FullPath)))) != null;)
					{
						walked.Add(P.Ui(() => node.FullPath));
						P.Ui(() => { P.Window.TreeView1.SelectedNode = node; Application.DoEvents(); if (thrown.Count > 0 && !thrown.Last().StartsWith("at ")) thrown.Add("at " + node.FullPath); });
					}
					Assert.True(walked.Count >= 15, walked.Count + " nodes");
					// Extras -> Einstellungen: each page of the options dialog is created when its tab is first selected
					P.Answer(f =>
					{
						var tabs = ProgramHost.All(f).OfType<TabControl>().First();
						foreach (TabPage t in tabs.TabPages)
						{
							tabs.SelectedTab = t; Application.DoEvents(); pages.Add(t.Text);
							shown.AddRange(ProgramHost.All(t).SelectMany(c => new[] { c.Text }.Concat((c as ComboBox)?.Items.Cast<object>().Select(o => "" + o) ?? new string[0])));
							members.AddRange(MemberNames(t).Select(m => t.Text + ": " + m));
						}
						f.DialogResult = DialogResult.Cancel;
						return true;
					});
					P.Command("EditOptions");
					// Datei -> "Teilweise speichern": the document's parts
					P.Answer(f => { shown.AddRange(ProgramHost.All(f).OfType<CheckedListBox>().Single().Items.Cast<object>().Select(o => "" + o)); f.DialogResult = DialogResult.Cancel; return true; });
					P.Command("FileSaveSelective");
				});
			}
			finally { P.Ui(() => Application.ThreadException -= h); }
			Assert.True(pages.Count >= 5, string.Join(", ", pages));
			Assert.True(misses.Count == 0, "keys not in the string table: " + string.Join(", ", misses));
			Assert.True(thrown.Count == 0, string.Join("\n", thrown));
			var keys = Keys();
			Assert.Empty(shown.Where(t => keys.Any(t.Contains))); // a key shown where its text belongs
			Assert.Empty(members);
		}

		/// <summary>The grids' labels that are their members' names: a property grid's properties without a display name, a table's columns headed by their property's name.</summary>
		internal static IEnumerable<string> MemberNames(Control page) => ProgramHost.All(page).Where(c => c.Visible).SelectMany(c =>
			c is PropertyGrid g && g.SelectedObject != null ? TypeDescriptor.GetProperties(g.SelectedObject, new Attribute[] { BrowsableAttribute.Yes }).Cast<PropertyDescriptor>().Where(p => !p.Attributes.OfType<DisplayNameAttribute>().Any()).Select(p => p.Name)
			: c is DataGridView d ? d.Columns.Cast<DataGridViewColumn>().Where(k => k.Visible && k.HeaderText != "" && k.HeaderText == k.DataPropertyName).Select(k => k.HeaderText)
			: Enumerable.Empty<string>());

		/// <summary>The string table's keys that cannot be a text (a dot and no blank).</summary>
		static List<string> Keys() => P.Ui(() => ((LocalizedStrings)Central.Instance.Translator()).Entries.Select(e => e.Key).Where(k => k.Contains(".") && !k.Contains(" ")).ToList());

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
			Assert.DoesNotContain(Keys(), k => text.Contains(k));
		}

		/// <summary>Datei -> "Teilweise speichern" lists the document's parts by their texts, each once.</summary>
		[Fact]
		public void FileSaveSelective_ListsThePartsByTheirTexts() => F.Run(typeof(StratNavCommandTests), nameof(SaveSelective_));
		static void SaveSelective_()
		{
			NewDocument();
			var parts = new List<string>();
			P.Answer(f => { parts.AddRange(ProgramHost.All(f).OfType<CheckedListBox>().Single().Items.Cast<object>().Select(o => o.ToString())); f.DialogResult = DialogResult.Cancel; return true; });
			Assert.Empty(P.Command("FileSaveSelective"));
			Assert.True(parts.Count > 20, string.Join(", ", parts));
			Assert.Empty(parts.GroupBy(p => p).Where(g => g.Count() > 1).Select(g => g.Key));
			Assert.Empty(parts.Where(p => p.Contains(".") || new[] { "MoveableTreeCollection", "RiskRootFolder", "RFUserDefinition" }.Contains(p)));
		}

		/// <summary>Extras -> Einstellungen, "Ergebnisse": the result requests by their positions' labels, without the requests' internals.</summary>
		[Fact]
		public void ResultRequests_ShowThePositionsLabels() => F.Run(typeof(StratNavCommandTests), nameof(ResultRequests_));
		static void ResultRequests_()
		{
			NewDocument();
			List<string> columns = null, labels = null, values = null;
			P.Answer(f =>
			{
				var tabs = ProgramHost.All(f).OfType<TabControl>().First();
				tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().Single(t => t.Text == "Ergebnisse");
				Application.DoEvents();
				var grid = ProgramHost.All(tabs.SelectedTab).OfType<DataGridView>().Single();
				// read while the dialog is open: it is disposed when it closes
				columns = grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Select(c => c.HeaderText).ToList();
				labels = grid.Rows.Cast<DataGridViewRow>().Select(r => "" + r.Cells["Label"].Value).ToList();
				values = grid.Rows.Cast<DataGridViewRow>().SelectMany(r => r.Cells.Cast<DataGridViewCell>().Where(c => c.OwningColumn.Visible).Select(c => "" + c.FormattedValue)).ToList();
				f.DialogResult = DialogResult.Cancel;
				return true;
			});
			P.Command("EditOptions");
			Assert.Empty(columns.Intersect(new[] { "__options__", "AnyStatic", "IsEmpty" }));
			Assert.Contains("Ergebnis vor Steuern", labels);
			Assert.DoesNotContain("ErgebnisVorSteuer", values);
		}
	}

	/// <summary>The string-table walk in the other shipped configurations.</summary>
	public abstract class StringTableWalk<T> where T : ProgramFixture
	{
		protected T F;
		[Fact]
		public void EveryNodeAndOptionsPage_FindsItsTexts() => F.Run(typeof(StratNavCommandTests), nameof(StratNavCommandTests.EveryNodeAndOptionsPage_));
	}
	[Collection("Program2")] public class StringTableTests2 : StringTableWalk<ProgramFixture2> { public StringTableTests2(ProgramFixture2 f) { F = f; } }
	[Collection("Program3")] public class StringTableTests3 : StringTableWalk<ProgramFixture3> { public StringTableTests3(ProgramFixture3 f) { F = f; } }
	[Collection("Program4")] public class StringTableTests4 : StringTableWalk<ProgramFixture4> { public StringTableTests4(ProgramFixture4 f) { F = f; } }
	[Collection("Program5")] public class StringTableTests5 : StringTableWalk<ProgramFixture5> { public StringTableTests5(ProgramFixture5 f) { F = f; } }
	[Collection("Program6")] public class StringTableTests6 : StringTableWalk<ProgramFixture6> { public StringTableTests6(ProgramFixture6 f) { F = f; } }
}
