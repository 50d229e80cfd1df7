using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>
	/// The program's start (079): what Main does after the licence check, with the shipped configuration
	/// (see <see cref="ProgramHost"/>). Needs the ProjectReference ../../079_StratNav/src/StratNav.csproj.
	/// </summary>
	[Collection("Program")]
	public class StratNavStartTests
	{
		readonly ProgramFixture F;
		public StratNavStartTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void AfterTheLicenceCheck_ShippedConfiguration_OpensMainWindowWithTreeAndMenu() => F.Run(GetType(), nameof(OpensMainWindowWithTreeAndMenu));
		static void OpensMainWindowWithTreeAndMenu()
		{
			Assert.False(P.Program.abort);
			P.Ui(() =>
			{
				Assert.Same(P.Window, NavBase.Program.MainWindow);
				Assert.Equal("Risikokompass", P.Window.TreeView1.Nodes[0].Text);
				Assert.True(P.Window.TreeView1.Nodes[0].Nodes.Count > 0);
				var menus = P.Window.MainMenuStrip.Items.Cast<ToolStripItem>().Select(i => i.Text).ToList();
				Assert.Equal(new[] { "&Datei", "&Bearbeiten", "E&xtras", "&Hilfe" }, menus);
			});
			Assert.Empty(P.Rec.Errors);
		}
	}
}
