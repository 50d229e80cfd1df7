/*
 * Pairs generated source text with the file name it may be saved under. Save writes the text to
 * that file and does nothing when the name is null or empty.
 */
using System.IO;
using System.Diagnostics;
namespace Evdavik.Compiler
{
	[DebuggerDisplay("CompilationFile {FileName}")]
	public class CompilationFile
	{
		public CompilationFile(string filename,string source)
		{
			this.Source=source;
			FileName=filename;
		}
		public string Source {get; private set;}
		public string FileName {get; private set;}
		public void Save()
		{
			if (!string.IsNullOrEmpty(FileName))
			{
				using (var sw = new StreamWriter(FileName))
				{
					sw.Write(Source);
					sw.Close();
				}
			}
		}

	}
}
