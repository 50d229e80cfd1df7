using System;
using System.IO;

namespace Evdavik.BasicApp
{
    internal static partial class DocumentStartupHandler
    {
        /// <summary>
        /// Path to work on: the original copied under the naming schema into the configured folder;
        /// without a folder the renamed path beside the original, not copied. A failed copy is
        /// reported and the path still returned.
        /// </summary>
        private static string GenerateFilePath(string originalFilePath, FileHandlingOptions options)
        {
            var actualFileName = AdjustFileName(Path.GetFileName(originalFilePath), options.OpenCopyNamingSchema);
            var location = GetLocation(originalFilePath, options);
            if (string.IsNullOrEmpty(location)) return Path.Combine(Path.GetDirectoryName(originalFilePath), actualFileName);
            var actualPath = Path.Combine(location, HandleExistingFile(actualFileName, location, options.OpenCopySaveOverwrite));
            try
            {
                if (!string.Equals(Path.GetFullPath(originalFilePath), Path.GetFullPath(actualPath), StringComparison.OrdinalIgnoreCase))
                    File.Copy(originalFilePath, actualPath, true);
            }
            catch (Exception ex)
            {
                Central.Instance.Get(Sole.ErrorHandler).ReportError(new Evdavik.Basics.LocalUserUIException(ex));
            }
            return actualPath;
        }
    }
}
