/*
 * Builds a one-step calculation, c = a + b, feeds it to InvestigateControl and checks the graph it
 * lays out. It expects a node per requirement, an edge from each input to the result, a formula
 * node for c and a left-to-right layout. Finally the control is drawn to a 400x300 bitmap, so
 * painting runs without a shown window.
 */
using System.Collections.Generic;
using Investigator;
using Xunit;

namespace StratNav.Tests
{
	public class InvestigatorTests
	{
		/// <summary>c = a + b, with a and b entered by the user.</summary>
		class SumMill : IMill, IMath
		{
			public string Name { get; set; } = "Summe";
			/// <summary>
			/// Declares a and b as user inputs and c as the output. These three names become the
			/// graph's node keys, and the two edges join a and b to c.
			/// </summary>
			public void GetWorkflow(Workflow w, Supplys supply)
			{
				w.AddInput(new Requirement("a", typeof(double), ExpectedSource.Input));
				w.AddInput(new Requirement("b", typeof(double), ExpectedSource.Input));
				w.AddOutput(new Requirement("c", typeof(double), ExpectedSource.Output));
			}
			public string Formula(DescriptionType type, NamedMathParameters param, Supplys supply) => "c = a + b";
		}

		[Fact]
		public void SmallCalculationGraphIsLaidOutLeftToRight()
		{
			var input = new DynamicInput();
			input.AddRoot(new SumMill());
			using (var ic = new InvestigateControl())
			{
				ic.SetInput(input);
				var g = ic.Graph;
				Assert.Equal(new[] { "a", "b", "c" }, new SortedSet<string>(g.NodeMap.Keys));
				Assert.Equal(2, new List<Microsoft.Msagl.Drawing.Edge>(g.Edges).Count);
				Assert.IsType<FormulaOnNode>(g.NodeMap["c"].Attr.GeometryNode);
				double xa = g.NodeMap["a"].Attr.GeometryNode.Center.X, ya = g.NodeMap["a"].Attr.GeometryNode.Center.Y;
				double xc = g.NodeMap["c"].Attr.GeometryNode.Center.X;
				// the inputs come before the result along the layer direction (left to right)
				Assert.True(xc > xa, $"a at {xa}, c at {xc}");
				Assert.NotEqual(ya, g.NodeMap["b"].Attr.GeometryNode.Center.Y);
				Assert.Equal(Microsoft.Msagl.Drawing.LayerDirection.LR, g.Attr.LayerDirection);
				ic.Size = new System.Drawing.Size(400, 300);
				using (var bmp = new System.Drawing.Bitmap(400, 300))
					ic.DrawToBitmap(bmp, new System.Drawing.Rectangle(0, 0, 400, 300));
			}
		}
	}
}
