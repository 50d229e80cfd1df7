using System.Collections.Generic;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Render;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The placeholders the print page lists are replaced in the print.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A footer "Seite &amp;p von &amp;n – &amp;f" typed on "Drucken": each page of the "Risikocockpit" print shows its number, the count of pages printed and the document's file name.</summary>
		[Fact]
		public void PrintTab_TheFooterPrintsThePageCountAndTheFileName() => F.Run(typeof(StratNavCommandTests), nameof(PrintCodes_));
		static void PrintCodes_()
		{
			NewDocumentWithRisks();
			P.Select("Risikocockpit");
			P.Ui(() => Current.CurrentFileInfo = new FileInfo(Path.Combine(NewDir(), "druck.riko")));
			P.Answer(f =>
			{
				var page = Tab(f, "Drucken");
				if (page == null) return true;
				Find<TextBox>(page, "FooterCenter").Text = "Seite &p von &n – &f";
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("EditOptions"));
			try
			{
				var footers = P.Ui(() =>
				{
					var pd = (HeadedPrintDocument)typeof(PrintManager).GetMethod("prepareprinting", Hidden).Invoke(PrintManager.Instance, null);
					var printed = new List<string>();
					pd.PrintContent += (s, e) => printed.Add(s.Expand(s.HeaderFooter.footer[1])); // after the report's own handler, as the footer is drawn
					pd.PrintController = new PreviewPrintController();
					pd.Print();
					return printed;
				});
				Assert.True(footers.Count > 1);
				Assert.Equal(footers.Select((t, i) => $"Seite {i + 1} von {footers.Count} – druck.riko"), footers);
			}
			finally { P.Ui(() => Evdavik.Aggr.PrintOptions.CurrentInstance.footer[1] = "&d"); }
		}
	}
}
