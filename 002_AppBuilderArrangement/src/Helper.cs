/*
 * Path helpers: one finds where two strings first differ, the other expresses a file path relative
 * to a base directory.
 */
using System;

namespace AppBuilder.Arrangement
{
    public static class Helper
    {
        public static int FirstDifference(this string first, string second)
        {
            if (second == null)
                throw new System.ArgumentNullException();

            // Case-insensitive; when one string is a prefix of the other the shorter length is
            // returned, e.g. abc and ABD give 2, ab and abc give 2.
            for (int i = 0; i < first.Length; i++)
			{
                if (i == second.Length) return i;
                if (char.ToLower(second[i]) !=char.ToLower(first[i]))
                    return i;

			}
            return first.Length;
        }

        public static string MakeRelative(string BasePath, string absoluteFilename)
        {
            string myPath = BasePath;
            if (!String.IsNullOrEmpty(myPath) && !myPath.EndsWith(@"\"))
            {
                myPath += @"\";  //Base path must end with a "\", or it's interpreted as a relative path
            }

            var baseUri = new Uri(myPath, UriKind.RelativeOrAbsolute);
            // A base with no drive or scheme is rejected with InvalidOperationException.
            if (!baseUri.IsAbsoluteUri)
            {
                throw new InvalidOperationException("Der Pfad \"" + BasePath + "\" ist nicht absolut; keine Laufwerksangabe oder ähnl.");
            }
            // The relative URI is unescaped and slashes turned back to backslashes, e.g. base C:\a
            // and C:\a\b\c.txt give b\c.txt.
            return Uri.UnescapeDataString(baseUri.MakeRelativeUri(new Uri(absoluteFilename)).ToString()).Replace('/', '\\');
        }
    }
}
