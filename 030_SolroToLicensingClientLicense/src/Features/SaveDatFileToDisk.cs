/*
 * Registers a delegate that replaces the dat file in the folder _pathOfDatFile under the parent of
 * Application.LocalUserAppDataPath. Every existing file with the dat extension is deleted, then
 * the Base64 content is decoded and written under the given name.
 */
using System;
using System.Linq;
using System.IO;
using Application = System.Windows.Forms.Application;

namespace SolroTo.Licensing.Client.License.Features
{
	public class SaveDatFileToDisk
	{
		private readonly string _pathOfDatFile;

		private SaveDatFileToDisk(string pathOfDatFile)
		{
			_pathOfDatFile = pathOfDatFile;
		}

		public static SaveDatFileToDisk Create(string pathOfDatFile)
		{
			return new SaveDatFileToDisk(pathOfDatFile);
		}

		public void Integrate()
		{
			FlowEntryPoints.SaveDatFileToDisk = ExecuteFeature;
		}

		public void ExecuteFeature(string datFileContent, string datFileName)
		{
			// Resolved before any deletion, so a name that escapes the folder throws
			// ArgumentException with nothing removed.
			var datFilePath = GetDatFilePath(datFileName);
			var fileList = Directory.EnumerateFiles($@"{Path.Combine($@"{Application.LocalUserAppDataPath}\..\", _pathOfDatFile)}")
				.Where(fileName => fileName.EndsWith($".{Constants.DatFileExtension}"))
				.Select(fileName => new FileInfo(fileName))
				.ToList();

			fileList.ForEach(file => file.Delete());

			// A malformed Base64 string throws FormatException here, after the old dat files are
			// already gone.
			var datFileBytes = Convert.FromBase64String(datFileContent);

			File.WriteAllBytes(datFilePath, datFileBytes);
		}

		private string GetDatFilePath(string datFileName)
		{
			// Normalizes to exactly one trailing separator so the prefix check matches whole
			// folders: with base C:\A\Dat\, the name ..\x.dat resolves to C:\A\x.dat and is
			// rejected, and a sibling such as C:\A\Dat2 cannot pass either.
			var baseDirectory = Path.GetFullPath(Path.Combine($@"{Application.LocalUserAppDataPath}\..\", _pathOfDatFile))
				.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
			var datFilePath = Path.GetFullPath(Path.Combine(baseDirectory, datFileName));

			if(!datFilePath.StartsWith(baseDirectory, StringComparison.OrdinalIgnoreCase))
			{
				throw new ArgumentException("The dat file name must refer to a file inside the dat file folder.", nameof(datFileName));
			}

			return datFilePath;
		}
	}
}
