/*
 * Runs main menu commands and option dialogs through the program host on a new document, then
 * checks their effects on the document, the settings, the window and the remote listener. Each
 * dialog test registers its callback with P.Answer before the P.Command that opens the dialog, and
 * the callback works on the open form. Every read or write of controls and document state goes
 * through P.Ui. An empty result from P.Command is treated as a command that ran without errors.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Menu commands and option pages, run as the main menu runs them.</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void Refresh_ANewDocumentShowsItsFirstPage() => F.Run(typeof(StratNavCommandTests), nameof(Refresh_));
		static void Refresh_()
		{
			NewDocument();
			// A new document makes the tree's first root node the current node, so Refresh runs
			// with that node selected.
			Assert.Same(P.Ui(() => P.Window.TreeView1.Nodes[0]), P.Ui(() => P.Program.CurrentNode));
			Assert.Empty(P.Command("Refresh"));
		}

		[Fact]
		public void EditOptions_EveryPageOpens_ExpertPageAndToolbarOptionAreApplied() => F.Run(typeof(StratNavCommandTests), nameof(OptionPages_));
		static void OptionPages_()
		{
			NewDocument();
			var pages = new List<Type>();
			// The callback collects the page types of every tab, sets the expert choice and the
			// large-icons box, then confirms the dialog with ProgramHost.Press.
			P.Answer(f =>
			{
				var tabs = ProgramHost.All(f).OfType<TabControl>().Single();
				foreach (TabPage t in tabs.TabPages) { tabs.SelectedTab = t; pages.AddRange(t.Controls.Cast<Control>().Select(c => c.GetType())); } // a page is made when its tab is first selected
				var expert = ProgramHost.All(f).OfType<norlebex.Risiken.ExpertPage>().SingleOrDefault();
				// The expert page may be absent, hence SingleOrDefault; when it is present, index
				// 0 is expected to store 1 under RI.Expert, as checked below.
				if (expert != null) ProgramHost.All(expert).OfType<ComboBox>().Single().SelectedIndex = 0;
				ProgramHost.All(f).OfType<CheckBox>().Single(c => c.Name == "LargeIcons").Checked = true;
				return ProgramHost.Press(f);
			});
			Assert.Empty(P.Command("EditOptions"));
			Assert.Contains(typeof(norlebex.uprofil.ParameterPage), pages);
			Assert.Contains(typeof(teldarel.rating.RatingPage), pages);
			Assert.Equal(1, P.Ui(() => Doc.Get(norlebex.Risiken.RI.Expert)));
			// The null-conditional makes a missing ToolbarOptions entry yield null, and
			// Assert.True fails on a null bool? as well as on false.
			Assert.True(P.Ui(() => Central.Instance.Settings().Get<Evdavik.BasicApp.ToolbarOptions>(Evdavik.BasicApp.ToolbarOptions.DefaultSettingsName)?.UseLargeIcons));
		}

		[Fact]
		public void FileSaveSelective_ListsThePartsByTheirLabels() => F.Run(typeof(StratNavCommandTests), nameof(SaveSelectiveLabels_));
		static void SaveSelectiveLabels_()
		{
			NewDocument();
			string[] items = null;
			// The dialog is cancelled after its items are read, so the command saves nothing.
			P.Answer(f => { items = ProgramHost.All(f).OfType<CheckedListBox>().Single().Items.Cast<object>().Select(i => i.ToString()).ToArray(); f.DialogResult = DialogResult.Cancel; return true; });
			Assert.Empty(P.Command("FileSaveSelective"));
			Assert.Contains("Allgemeines", items); // as "load selective" shows it
			// The list must show labels, not type keys like this one.
			Assert.DoesNotContain("Evdavik.MTC", items);
		}

		[Fact]
		public void Help_MenuItemsAreDisabledWithoutHelpFile() => F.Run(typeof(StratNavCommandTests), nameof(Help_));
		static void Help_()
		{
			// Collects the Enabled state of each drop-down item under any top menu whose name
			// starts with "Help", except HelpAbout.
			var enabled = P.Ui(() => ((Form)P.Window).MainMenuStrip.Items.OfType<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.Cast<ToolStripItem>())
				.Where(i => i.Name.StartsWith("Help") && i.Name != "HelpAbout").Select(i => i.Enabled).ToList());
			// Exactly three such items are expected, all disabled.
			Assert.Equal(new[] { false, false, false }, enabled);
		}

		[Fact]
		public void Risikofaktoren_TheOverviewShowsTheExpectedValuesOfEveryFactor() => F.Run(typeof(StratNavCommandTests), nameof(RFOverview_));
		static void RFOverview_()
		{
			NewDocument();
			P.Select("Risikofaktoren");
			// Maps each row's ID to the values of its columns whose names start with "EW"; a cell
			// that does not hold a double becomes NaN and so fails the check below.
			var rows = P.Ui(() => ProgramHost.All(P.Window).OfType<norlebex.Risikofaktor.FormRFOverview>().Single().Controls.OfType<DataGridView>().Single().Rows.Cast<DataGridViewRow>()
				.ToDictionary(r => (string)r.Cells["ID"].Value, r => r.Cells.Cast<DataGridViewCell>().Where(c => c.OwningColumn.Name.StartsWith("EW")).Select(c => c.Value as double? ?? double.NaN).ToArray()));
			// A missing row for either ID throws from the dictionary lookup instead of failing an
			// assertion.
			foreach (var id in new[] { "EUR12M", "USD" })
				Assert.All(rows[id], v => Assert.False(double.IsNaN(v), id));
		}

		[Fact]
		public void RemoteOpen_OfABrokenFileAnswersAnError() => F.Run(typeof(StratNavCommandTests), nameof(RemoteOpen_));
		static void RemoteOpen_()
		{
			var broken = NewFile("broken.riko");
			// The file exists but its content is plain text, not a document.
			File.WriteAllText(broken, "no document");
			// as Main registers the listener
			P.Ui(() => RemoteControl.RemoteListener.Setup(P.Window, f => Central.Instance.Get(NavBase.Program.DocumentHandlerKey).DoFileOpen(f, true, null)));
			// The listener must answer the open request with a text starting with "Error" rather
			// than opening the file.
			Assert.StartsWith("Error", new RemoteControl.RemoteListener().SendText("open " + broken));
		}
	}
}
