/*
 * Imports annual financial statements from a user-selected Excel range into a Jahresabschluesse
 * series. ImportExcel collects the GuV and Bilanz report lines from the catalog config and presets
 * a selection range sized to them. Each table column after the first becomes one new statement
 * through ImportJahresabschluss2. Conversion errors are shown, and the user may abort. Only when
 * every column has converted are the statements dated one year apart and added, either after the
 * last existing statement or from a chosen date after clearing the list. Failures are prompted or
 * reported rather than rethrown.
 */
using System;
using System.Linq;
using System.Collections.Generic;

using Evdavik;
using Services = Evdavik.Services;
using Evdavik.ExcImport;

using teldarel.data;

namespace teldarel.uprofil.data.Import
{
    class ExcelAux
    {
        public ExcelAux()
        {
        }
    }
    public class ImportExcelService
    {
        public void ImportExcel(Jahresabschluesse list)
        {
            // Set by the import-mode switch, then advanced once per statement through the ref
            // parameter of ImportJahresabschluesse.
            DateTime year;

            try
            {
                MJPlanung.JAConfig jaConfig = Evdavik.Services
                    ._AggrServicesExtension
                    .JAConfig(Evdavik.Services
                        ._CentralServices
                        .Catalog(Central.Instance)
                    );

                // GuV lines come first and Bilanz lines after, and this combined order is what the
                // converter receives. The line count sets how many rows the table must have.
                List<JAConfig.ReportLine> jaConfigLines = new List<JAConfig.ReportLine>();
                    jaConfigLines.AddRange(jaConfig.Reports["GuV"    ].AllLines);
                    jaConfigLines.AddRange(jaConfig.Reports["Bilanz" ].AllLines);

                var selectWorkbook = new SelectExcelTable();
                int baseRow = 2; // Mindestens 2, dann kommt eins dazu weil Row[0]==Description => Start bei 3

                // Example: with 30 config lines and baseRow 2, the preset range text is "A2:B32".
                selectWorkbook.Range.Text = string.Format("A{0}:B{1}", baseRow, jaConfigLines.Count + baseRow);
                if (selectWorkbook.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // Tabelle auf die JAs umschreiben
                    ImportExcelData iD = selectWorkbook.ImportExcelData;
                    object[,] table = iD.ImportedTable;
                    // Added to every error line below so the reported line numbers refer to
                    // worksheet rows rather than table indexes.
                    int offset = selectWorkbook.ImportOffset.Y;

                    // Dimension 0 counts rows. A table with fewer rows than config lines only
                    // triggers a prompt showing the expected count, and nothing is imported.
                    if (table.GetLength(0) < jaConfigLines.Count)
                        Services._CentralServices.Console(Central.Instance).Prompt(
                              string.Format(
                                  Services
                                  ._CentralServices
                                  .Translator(Central.Instance)["ExcelImport.ZuWenigeZeilen"]
                                , jaConfigLines.Count
                                )
                                , ConsoleCategory.eCCOutput
                              );
                    
                    else if (table.GetLength(1) < 2)
                    Services
                        ._CentralServices
                        .LocaleConsole(Central.Instance)
                        .Prompt("ExcelImport.Nur2Zeilen", Evdavik.ConsoleCategory.eCCOutputPopup);

                    else
                    {
                        // Statements are collected here first, so the Clear in replace mode and
                        // all additions to list happen only after every column converted and the
                        // user did not abort.
                        List<Jahresabschluss> jahresabschluesse = new List<Jahresabschluss>();
                        try
                        {

                            // Import in der JA
                            for (int count = 1; count < table.GetLength(1); count++)
                            {
                                // The loop starts at column 1, so column 0 is never converted.
                                // Each further column yields one statement.
                                Jahresabschluss jahresabschluss = list.CreateJahresabschluss();
                                var controlledConverter = new ImportJahresabschluss2(jahresabschluss, table, count, jaConfigLines);

                                var importErrors = controlledConverter.Convert();
                                if (importErrors.Count > 0)
                                {
                                    FormImportErrors f = new FormImportErrors();
                                    foreach (var err in importErrors)
                                        err.Line += offset;

                                    f.SetErrors(importErrors);

                                    // Any answer other than Yes leaves ImportExcel at once, and
                                    // the statements collected so far are neither dated nor added.
                                    if (f.ShowDialog() != System.Windows.Forms.DialogResult.Yes)
                                        return;
                                }
                                jahresabschluesse.Add(jahresabschluss);
                            }

                            // Import in der Zeitreihe
                            switch (iD.ImportMode)
                            {
                                case ImportMode.eAppend:
                                    // Append mode starts one year after the end date of the last
                                    // existing statement.
                                    year = list.letzter().enddate.AddYears(1);
                                    break;
                                case ImportMode.eReplace:
                                    // Replace mode empties the list first and starts at the date
                                    // chosen in the dialog.
                                    list.Clear(true);
                                    year = iD.ImportDate.Value;
                                    break;
                                default:
                                    year = DateTime.Now;
                                    // Any other mode throws, and the catch below turns this into
                                    // the import-failed prompt.
                                    throw new InvalidOperationException();
                            }
                            jahresabschluesse.ForEach(jahresabschluss =>
                            {
                                ImportJahresabschluesse(list, ref year, jahresabschluss);
                            });
                        }
                        catch (Exception)
                        {
                        // Every exception from conversion, mode handling or adding ends here, as a
                        // localized popup instead of an error report.
                        Services
                            ._CentralServices
                            .LocaleConsole(Central.Instance)
                            .Prompt("ExcelImport.ImportFehlgeschlagen", Evdavik.ConsoleCategory.eCCOutputPopup);
                        }
                    }
                } // if result == dialogResult.ok
            } // try   
            catch (SelectExcelWorkbook.ExcelNotFoundException)
            {
                // Only this exception type gets its own localized popup. All other exceptions from
                // outside the inner try go to the central error handler.
                Services
                    ._CentralServices
                    .LocaleConsole(Central.Instance)
                    .Prompt("ExcelImport.Error.ExcelNichtGefunden", Evdavik.ConsoleCategory.eCCOutputPopup);
            }
            catch (Exception e)
            {
                Services
                    ._CentralServices
                    .ErrorHandler(Central.Instance)
                    .ReportError(e);
            }
        } // ImportExcel

        /// <summary>
        /// Gives the statement the current year as its end date, then moves the caller's year
        /// forward by one. Successive calls therefore produce consecutive yearly end dates in
        /// column order.
        /// </summary>
        private static void ImportJahresabschluesse(Jahresabschluesse list, ref DateTime year, Jahresabschluss jahresabschluss)
        {
            jahresabschluss.enddate = year;
            year = year.AddYears(1);
            list.Add(jahresabschluss);
        }


    }
}
