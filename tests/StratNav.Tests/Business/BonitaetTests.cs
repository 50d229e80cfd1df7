/*
 * Tests the credit-standing extension on a document whose template registers only that extension.
 * One test renders the footnote report for an assigned rating, and the other edits the risk
 * profile through the node's data-bound combo box. The constructor first runs the program class's
 * static constructor, so the program's static setup is in place before any document is made.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Render;
using norlebex.Bonitaet;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>007 Bonität: credit-standing report and SuP risk profile entry.</summary>
	public class BonitaetTests
	{
		public BonitaetTests() => System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);

		static IDocument Document()
		{
			var t = new DocTemplate();
			t.RegisterExtension(new BonitaetExtension());
			return new XMLBasedDocument(t);
		}

		[Fact]
		public void BonitaetReportShowsAssignedRatingWithItsPoD()
		{
			var doc = Document();
			// The footnote is expected to show grade 7 as the assigned rating, together with that
			// grade's net PD and the comment.
			doc[BonitaetExtension.Bonitaet.Name] = new BonitaetData { RatingGrund = 1, RatingNote = 7, KommentarRating = "Sonderfall" };
			var r = new RenderFootnote();
			r.SetDocument(doc);
			// The small bitmap serves only to get a Graphics object for the layout pass.
			using (var bmp = new Bitmap(10, 10))
			using (var g = Graphics.FromImage(bmp))
				r.RenderTable(new RenderLayoutArgs(g, 600, 800, 800, true));
			string text = r.table.TextString('|');
			Assert.Contains("zugewiesenes Rating : BBB\r\n", text);
			Assert.Contains("Netto-PD : 0,38%\r\n", text);
			Assert.Contains("Sonderfall", text);
		}

		[Fact]
		public void SuPProfileIsEditedInTheDocument()
		{
			var doc = Document();
			var sup = new SuPData { Profile = "Fair" };
			doc[BonitaetExtension.SuP.Name] = sup;
			var node = new SuPNode { Document = doc };
			// The control sits in a shown window before ToForm loads the profile, and WriteValue
			// pushes the new choice into the same SuPData instance that the document holds.
			using (var window = new Form())
			{
				window.Controls.Add(node.control());   // as in the main window
				window.Show();
				node.ToForm();
				var box = node.control().Controls.OfType<ComboBox>().Single();
				Assert.Equal("Fair", box.SelectedItem);
				box.SelectedItem = "Strong";
				box.DataBindings[0].WriteValue();
				Assert.Equal("Strong", sup.Profile);
			}
		}
	}
}
