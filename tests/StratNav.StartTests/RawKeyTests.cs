using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The third configuration's property editor ("Immobilien"): the property pane shows its boxes, tables and figures by their texts.</summary>
	[Collection("Program3")]
	public class RawKeyTests3
	{
		readonly ProgramFixture3 F;
		public RawKeyTests3(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void Immobilien_PropertyPaneShowsTexts() => F.Run(typeof(RawKeyTests3), nameof(Immobilien_));
		static void Immobilien_()
		{
			TreeWalkTests.DocumentWithData(); // the property: purchase, plot, building with a compound of two 100 m² offices, sale
			P.Select("Immobilien");
			var layer = P.Ui(() => ((norlebex.Immo.ImmoDoc)NavBase.Program.CurrentDocument["NORLEBEX.IMMO"]).Layers[0]);
			var boxes = new List<string>();
			var members = new List<string>();
			string area = null;
			foreach (var species in new[] { "Buy", "Plot", "Building", "Compound", "Sell" })
				P.Ui(() =>
				{
					layer.Select(layer.NodeList.Cast<Evdavik.Graph.NodeObj>().First(n => n.Species.Name == species), Evdavik.Graph.SelectMode.replace); // as a click on the shape selects it
					Application.DoEvents();
					var pane = ProgramHost.All(P.Program.CurrentNode.control()).OfType<Evdavik.Graph.DefaultFormInput>().Single(c => c.Visible);
					boxes.AddRange(ProgramHost.All(pane).OfType<Evdavik.CollapseBox>().Select(b => b.Text));
					members.AddRange(StratNavCommandTests.MemberNames(pane).Select(m => species + ": " + m));
					var box = ProgramHost.All(pane).FirstOrDefault(c => c.DataBindings.Cast<Binding>().Any(b => b.BindingMemberInfo.BindingField == "AreaPerUnit"));
					if (box != null) area = ProgramHost.All(box).OfType<TextBox>().Single().Text;
				});
			Assert.Equal(new[] { "Kauf", "Grundstück", "Gebäude", "Einheiten", "Verkauf" }, boxes);
			Assert.Empty(members);
			Assert.Equal("100,00", area.Trim()); // an area, not an amount of money
		}
	}

	/// <summary>The sixth configuration's park page ("Windpark"): its property grid names the park's figures.</summary>
	[Collection("Program6")]
	public class RawKeyTests6
	{
		readonly ProgramFixture6 F;
		public RawKeyTests6(ProgramFixture6 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void Windpark_PropertyGridNamesTheFigures() => F.Run(typeof(RawKeyTests6), nameof(Windpark_));
		static void Windpark_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select("Windpark"); // the folder, then its park
			var members = P.Ui(() =>
			{
				P.Window.TreeView1.SelectedNode = P.Window.TreeView1.SelectedNode.Nodes.Cast<TreeNode>().First(n => n.Text == "Windpark");
				Application.DoEvents();
				return StratNavCommandTests.MemberNames(P.Program.CurrentNode.control()).ToList();
			});
			Assert.Empty(members);
		}
	}
}
