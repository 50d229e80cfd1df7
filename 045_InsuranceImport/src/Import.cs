/*
 * Runs one insurance import into a document: it asks the user for a file, worksheet and mode,
 * reads the rows with ExcelImporter, and hands them to VersicherungImporter. Failures are reported
 * as localized console errors rather than thrown, but only for the caught exception types.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Services;
using System;
using System.IO;
using System.Windows.Forms;

namespace InsuranceImport
{
    public static class Import
    {
        public static void Run(IDocument document)
        {
            var settings = QueryUserForImportSettings();
            // Null means the dialog was not confirmed, so nothing is read or changed.
            if (settings == null) return;

            try
            {
                Insurance[] insurances;
                // FileShare.ReadWrite allows reading a file that another program still holds open
                // for writing; the stream is closed before the document is touched.
                using (var stream = File.Open(settings.FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    insurances = ExcelImporter.Import(stream, settings.WorkSheet);

                // A non-null result means some rows failed to map, while the rows that mapped were
                // already added.
                if (VersicherungImporter.Import(insurances, document, settings.ImportMode) != null)
                {
                    _CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("ImportVersicherungen.Error3", ConsoleCategory.Error);
                }
            }
            catch (InvalidOperationException)
            {
                // Raised by ExcelImporter for a missing sheet, unknown column or unconvertible
                // cell.
                _CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("ImportVersicherungen.Error4", ConsoleCategory.Error);
            }
            catch (IOException)
            {
                _CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("ImportVersicherungen.Error1", ConsoleCategory.Error);
            }
        }

        private static ExcelImportSettings QueryUserForImportSettings()
        {
            using (var dialog = new SelectExcelFileDialog())
            {
                // Any result other than OK yields null, which Run treats as a cancel.
                if (dialog.ShowDialog() != DialogResult.OK) return null;

                return dialog.ExcelImportSettings();
            }
        }
    }
}
