/*
 * Registers a delegate that clears the dat file folder, found as _pathOfDatFile under the parent
 * of Application.LocalUserAppDataPath. It first resolves the given name inside that folder,
 * rejecting names that escape it, then deletes every file with the dat extension there and finally
 * the named file itself.
 */
using System;
using System.Linq;
using System.IO;
using Application = System.Windows.Forms.Application;

namespace SolroTo.Licensing.Client.License.Features
{
	public class RemoveDatFileFromDisk
	{
		private readonly string _pathOfDatFile;

		private RemoveDatFileFromDisk(string pathOfDatFile)
		{
			_pathOfDatFile = pathOfDatFile;
		}

		public static RemoveDatFileFromDisk Create(string pathOfDatFile)
		{
			return new RemoveDatFileFromDisk(pathOfDatFile);
		}

		public void Integrate()
		{
			FlowEntryPoints.RemoveDatFileFromDisk = ExecuteFeature;
		}

		private void ExecuteFeature(string datFileName)
		{
			var datFilePath = GetDatFilePath(datFileName);
			var fileList = Directory.EnumerateFiles($@"{Path.Combine($@"{Application.LocalUserAppDataPath}\..\", _pathOfDatFile)}")
				.Where(fileName => fileName.EndsWith($".{Constants.DatFileExtension}"))
				.Select(fileName => new FileInfo(fileName))
				.ToList();

			fileList.ForEach(file => file.Delete());
			// File.Delete does not throw for a missing file, so this step passes even when the
			// named file was one of the dat files already removed above.
			File.Delete(datFilePath);
		}

		private string GetDatFilePath(string datFileName)
		{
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
