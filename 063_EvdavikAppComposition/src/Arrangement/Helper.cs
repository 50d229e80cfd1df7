using System;

namespace Evdavik.AppComposition.Arrangement
{
	public static class Helper
	{
		/// <summary>
		/// Returns the index of the first case insensitive difference of the strings
		/// </summary>
		/// <param name="first">First string</param>
		/// <param name="second">Second string</param>
		public static int FirstDifference(this string first, string second)
		{
			if (second == null)
				throw new ArgumentNullException();

			// Comparison stops at the end of either string. For "abc" and "ab", the result is 2.
			for (int i = 0; i < first.Length; i++)
			{
				if (i == second.Length)
					return i;

				if (char.ToLower(second[i]) != char.ToLower(first[i]))
					return i;
			}
			return first.Length;
		}

		/// <summary>
		/// Relative Pfadberechnung
		/// </summary>
		public static string MakeRelative(string BasePath, string absoluteFilename)
		{
			// A backslash is appended so the Uri treats BasePath as a folder. Without it, the last
			// segment would be dropped from the relative result.
			var absoluteDir = BasePath;
			if (!String.IsNullOrEmpty(absoluteDir) && !absoluteDir.EndsWith(@"\"))
				absoluteDir += "\\";
			var folderUri = new Uri(absoluteDir, UriKind.RelativeOrAbsolute);
			if (!folderUri.IsAbsoluteUri)
				throw new InvalidOperationException("Der Pfad \"" + BasePath + "\" ist nicht absolut; keine Laufwerksangabe oder ähnl.");

			// The Uri result uses '/' and percent-escapes characters such as spaces; both are undone.
			return Uri.UnescapeDataString(folderUri.MakeRelativeUri(new Uri(absoluteFilename)).ToString()).Replace('/', '\\');
		}
	}
}
