using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing.Printing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Evdavik;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>FilePageSetup, FilePrintPreview and FilePrint on the risk inventory's page (printing needs a printer: CI adds CUPS-PDF).</summary>
	public partial class StratNavCommandTests
	{
		static PageSettings Stored() => Central.Instance.Get<ISettings>(Sole.Settings).Get<PageSettings>(Evdavik.Render.PrintManager.SettingsKey);

		static int Completed()
		{
			var p = Process.Start(new ProcessStartInfo("lpstat", "-W completed -o PDF") { RedirectStandardOutput = true, UseShellExecute = false });
			var n = p.StandardOutput.ReadToEnd().Split('\n').Count(l => l.StartsWith("PDF-"));
			p.WaitForExit();
			return n;
		}

		[Fact]
		public void FilePageSetup_FilePrintPreview_FilePrint() => F.Run(GetType(), nameof(Print_));
		static void Print_()
		{
			NewDocumentWithRisks();
			// page setup: landscape, left margin 30 mm; the stored page settings take them, the other margins stay (as near as whole millimetres go)
			var top = P.Ui(() => Stored().Margins.Top);
			P.Answer(f =>
			{
				Control C(string name) => ProgramHost.All(f).FirstOrDefault(c => c.Name == name);
				if (C("textbox_left") == null) return false;
				((RadioButton)C("radio_landscape")).Checked = true;
				C("textbox_left").Text = "30";
				return ProgramHost.Press(f);
			});
			Assert.Empty(P.Command("FilePageSetup"));
			P.Ui(() => { Assert.True(Stored().Landscape); Assert.InRange(Stored().Margins.Left, 117, 119); Assert.InRange(Stored().Margins.Top, top - 3, top + 3); });
			// preview: the preview prints the page, landscape
			var pages = new List<bool>();
			P.Answer(f =>
			{
				if (!(f is PrintPreviewDialog d)) return false;
				d.Document.PrintPage += (s, e) => pages.Add(e.PageSettings.Landscape);
				var c = ProgramHost.All(d).OfType<PrintPreviewControl>().Single();
				c.InvalidatePreview();
				c.Refresh();
				d.Close();
				return true;
			});
			Assert.Empty(P.Command("FilePrintPreview"));
			Assert.NotEmpty(pages);
			Assert.All(pages, Assert.True);
			// print: the printer completes the job (CUPS-PDF has written the PDF)
			var before = Completed();
			P.Answer(f => f.Text == "Print" && ProgramHost.Press(f));
			Assert.Empty(P.Command("FilePrint"));
			for (int i = 0; i < 60 && Completed() == before; i++) Thread.Sleep(500);
			Assert.True(Completed() > before);
		}
	}
}
