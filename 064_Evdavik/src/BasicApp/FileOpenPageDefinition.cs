/*
 * Registers the FileOpen options page and builds it as a FileOpenPage for the given form, always
 * passing true and ignoring the document.
 */
using Evdavik.Infrastructure;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.BasicApp
{
	[OptionsPage("FileOpen", "Datei-Einstellungen")]
	public class FileOpenPageDefinition : OptionsPageDefinition
	{
		public FileOpenPageDefinition()
			: base("FileOpen", "FP.Caption")
		{
		}


		public override UserControl CreatePage(IFormOptions form, IDocument doc)
		{
			return new FileOpenPage(form, true);
		}

	}
}
