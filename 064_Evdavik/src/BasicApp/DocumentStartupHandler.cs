/*
 * Carries out the OnStartup choice through the fileOpen callback: a null pair for an empty
 * document, or the most recent or template file paired with a path from GenerateFilePath. A
 * missing file also yields the null pair, while an unknown OnStartup value never calls the
 * callback. The other helpers derive a copy name by scheme, a target folder by save mode, and a
 * numbered name such as report(2).txt when a name is taken.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;

namespace Evdavik.BasicApp
{
    internal static partial class DocumentStartupHandler
    {
        /// <summary>
        /// Any schema other than 1 or 2 keeps the name. With 2, "report.txt" becomes "report_" plus
        /// the time to the minute plus ".txt", so two copies made within one minute get the same
        /// name.
        /// </summary>
        private static string AdjustFileName(string originalFileName, int namingSchema)
        {
            switch (namingSchema)
            {
                default:
                case 0: // original name
                    {
                        return originalFileName;
                    }
                case 1: // Präfix vor Dateiname setzen
                    {
                        return "Kopie von " + originalFileName;
                    }
                case 2: // Zeitstempel anfügen
                    {
                        return AppendToFileName(originalFileName, "_" + DateTime.Now.ToString("yyyy_MM_dd_HH_mm"));
                    }
            }
        }

        /// <summary>
        /// Only a file name is returned, so a directory is dropped: "C:\d\report.txt" with "(1)"
        /// gives "report(1).txt".
        /// </summary>
        private static string AppendToFileName(string fileName, string value)
        {
            return Path.GetFileNameWithoutExtension(fileName) + value + Path.GetExtension(fileName);
        }

        /// <summary>
        /// An empty string means no folder: mode 0, an unknown mode, or a fixed location that is
        /// empty or not an existing directory.
        /// </summary>
        private static string GetLocation(string originalFilePath, FileHandlingOptions options)
        {
            switch (options.OpenCopySaveMode)
            {
                default:
                case 0: // keinen sicheren Ort angegeben
                    {
                        return string.Empty;
                    }
                case 1: // at the same location as the original file
                    {
                        return Path.GetDirectoryName(originalFilePath);
                    }
                case 2: // fixed Save Location
                    {
                        return IsValidLocation(options.OpenCopySaveLocation) ? options.OpenCopySaveLocation : string.Empty;
                    }
            }
        }

        /// <summary>
        /// Only overwrite value 1 with a name already taken in location yields a new name;
        /// otherwise the name comes back as given.
        /// </summary>
        private static string HandleExistingFile(string originalFileName, string location, int overwrite)
        {
            if (overwrite == 1)
            {
                if (File.Exists(Path.Combine(location, originalFileName)))
                {
                    int maxSuffix = 0;
                    Match match = null;
                    string matchedFile = null;
                    // The "*" makes a wildcard such as "report*.txt" that narrows the candidates
                    // before the regex checks each one.
                    foreach (string file in Directory.EnumerateFiles(location, AppendToFileName(originalFileName, "*"), SearchOption.TopDirectoryOnly))
                    {
                        // The pattern runs on the full path and only accepts a name that is exactly
                        // the base name, "(digits)" and the extension, so "report(3).txt" yields 3
                        // while "report.txt" and "reportX(3).txt" yield no match.
                        Match m = Regex.Match(file, @"(?:^|[\\/])" + Regex.Escape(Path.GetFileNameWithoutExtension(originalFileName)) + @"\((\d+)\)" + Regex.Escape(Path.GetExtension(originalFileName)) + "$", RegexOptions.IgnoreCase);
                        if (m.Success)
                        {
                            int suffix = int.Parse(m.Groups[1].Value);
                            if (suffix > maxSuffix)
                            {
                                maxSuffix = suffix;
                                match = m;
                                matchedFile = file;
                            }
                        }
                    }

                    // With report(2).txt and report(5).txt present, the highest suffix 5 gives
                    // report(6); with no numbered copy yet, the first is report(1).
                    if (maxSuffix != 0)
                    {
                        // Group 1's index is a position in the full path the regex ran on, so only
                        // the digits change and the folder stays in the result.
                        return ReplaceInFileName(matchedFile, (maxSuffix + 1).ToString(), match.Groups[1].Index, match.Groups[1].Length);
                    }
                    else
                    {
                        return AppendToFileName(originalFileName, "(1)");
                    }
                }
            }

            return originalFileName;
        }

        private static void HandleOpenLastFile(FileHandlingOptions options, RecentFileList recentFiles, Action<FileInfo, FileInfo> fileOpen)
        {
            // A null list or a most recent entry that no longer exists falls back to an empty
            // document.
            string recentFile = recentFiles?.MostRecent();
            if (recentFile != null && File.Exists(recentFile))
            {
                string tmpFileName = GenerateFilePath(recentFile, options);
                fileOpen(new FileInfo(recentFile), new FileInfo(tmpFileName));
            }
            else
            {
                fileOpen(null, null);
            }
        }

        private static void HandleOpenTemplateFile(FileHandlingOptions options, Action<FileInfo, FileInfo> fileOpen)
        {
            // A missing or unset template also opens an empty document.
            string filePath = options.OpenTemplateFile;
            if (File.Exists(filePath))
            {
                string tmpFileName = GenerateFilePath(filePath, options);
                fileOpen(new FileInfo(filePath), new FileInfo(tmpFileName));
            }
            else
            {
                fileOpen(null, null);
            }
        }

        private static bool IsValidLocation(string location)
        {
            return !string.IsNullOrEmpty(location) && Directory.Exists(location);
        }

        public static void ProcessStartup(FileHandlingOptions options, RecentFileList recentFiles, Action<FileInfo, FileInfo> fileOpen)
        {
            switch (options.OnStartup)
            {
                default:
                    {
                        break;
                    }
                case 0: // leeres Dokument
                    {
                        // ein leeres Dokument nutzen
                        fileOpen(null, null);
                        break;
                    }
                case 1: // letztes File öffnen
                    {
                        HandleOpenLastFile(options, recentFiles, fileOpen);
                        break;
                    }
                case 2: // Templatefile öffnen
                    {
                        HandleOpenTemplateFile(options, fileOpen);
                        break;
                    }
            }
        }

        /// <summary>
        /// The digits are replaced as text, so the string can grow: "(9)" with "10" gives "(10)".
        /// </summary>
        private static string ReplaceInFileName(string fileName, string value, int startIndex, int length)
        {
            return fileName.Remove(startIndex, length).Insert(startIndex, value);
        }
    }
}
