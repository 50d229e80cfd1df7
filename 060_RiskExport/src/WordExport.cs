/*
 * Drives the export of the current risk document into a Word report built from a user-chosen
 * template. Run checks for unsaved changes, asks for a template and a target path, and hands both
 * to CreateReport. CreateReport copies the template to the target and opens the copy. It then
 * locates the markers listed in TemplateIds and builds data only for the markers present. Finally
 * it replaces each marker with generated content. The result decides whether Run opens the
 * report's folder or deletes the file and prompts the user, and IO errors become a console
 * warning.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using norlebex.Risiken;
using norlebex.Risiken.Options;
using DocumentFormat.OpenXml.Packaging;
using RiskExport.Model;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;

namespace RiskExport
{
    public static class WordExport
    {
        private const string SollIstVergleichId = "{{Soll-Ist-Vergleich}}";
        private const string RisikoAnalyseId = "{{Risikoanalyse}}";
        private const string RelevanzskalaId = "{{Relevanzskala}}";
        private const string SummarySollIstVergleichId = "{{Zusammenfassung Soll-Ist-Vergleich}}";
        /// <summary>
        /// These are the ids handed to LocatePlaceholders, and InsertExportDataIntoPlaceholders
        /// switches on the same constants, so a new marker needs an entry in both places.
        /// </summary>
        internal static readonly string[] TemplateIds = {SollIstVergleichId, RisikoAnalyseId, RelevanzskalaId, SummarySollIstVergleichId};

        /// <summary>
        /// Each early return leaves no file behind, because the template copy is only made inside
        /// CreateReport.
        /// </summary>
        public static void Run(ICurrentDocumentAdapter documentAdapter)
        {
            // Prevent export of document with unsaved changes
            if (documentAdapter.IsStillDirty())
            {
                return;
            }

            // Display file selector for word template to use for export
            var wordTemplateDocument = DisplayTemplateSelectDialog();
            if (wordTemplateDocument == null)
            {
                return;
            }

            // Display file saver for word report
            var wordRepordDocument = DisplaySaveAsDialog(wordTemplateDocument);
            if (wordRepordDocument == null)
            {
                return;
            }

            try
            {
                var exportResult = CreateReport(wordTemplateDocument, wordRepordDocument);
                // Only Success and EmptyResult are handled; any other value falls through with no
                // action.
                switch (exportResult)
                {
                    case QueryExportDataResult.Success:
                        // Open folder of created report
                        OpenFolderOfWordDocument(wordRepordDocument);
                        break;
                    case QueryExportDataResult.EmptyResult:
                        // An empty risk analysis still leaves a copied template on disk, so the
                        // file is removed before the user is told.
                        File.Delete(wordRepordDocument);
                        Central.Instance.LocaleConsole().Prompt("WordExport.Error2", ConsoleCategory.Info);
                        break;
                }
            }
            catch (IOException)
            {
                // Catches an IOException raised while copying, opening or writing the report.
                Central.Instance.LocaleConsole().Prompt("WordExport.Error1", ConsoleCategory.Warning);
            }
        }

        /// <summary>
        /// The export of Run without its dialogs: fills a copy of the template at the report path.
        /// </summary>
        internal static QueryExportDataResult CreateReport(string wordTemplateDocument, string wordRepordDocument)
        {
                // The option is copied into the settings on each export, so later reads of the
                // settings during this export see its current value.
                var exportSettings = RiskExportSettings.InstanceOrDefault();
                exportSettings.ShowUnknownForEmptyIstSoll = SimOptions.RisikoOptions().MaßnahmeIstZustandTextZeigen;
                // Extract export data from given template which will be included in the report
                CreateReportDocument(wordTemplateDocument, wordRepordDocument);
                QueryExportDataResult exportResult;
                // The package is opened editable. Leaving the using block disposes it, which with
                // the SDK's default autosave writes the edits back to the report file, even when
                // no data was inserted.
                using (var wordDoc = WordprocessingDocument.Open(wordRepordDocument, true))
                {
                    // Headline styles are collected before InsertExportStyles changes the styles
                    // part.
                    var templateStyles = wordDoc.LocateHeadlineStyles().ToArray();
                    WordTemplating.InsertExportStyles(wordDoc.LocateTableBaseStyle(), wordDoc);
                    var placeholders = WordTemplating.LocatePlaceholders(TemplateIds, wordDoc).ToArray();
                    var exportData = GetExportData(exportSettings, placeholders);
                    exportResult = exportData.Item1;
                    // On EmptyResult the placeholders stay untouched, and Run then deletes the
                    // file.
                    if (exportResult == QueryExportDataResult.Success)
                    {
                        // Inserting extracted export data into the given full qualified document
                        InsertExportDataIntoPlaceholders(templateStyles, placeholders, exportData.Item2, exportData.Item3, exportData.Item4, exportData.Item5);
                    }
                }
                return exportResult;
        }

        private static void CreateReportDocument(string wordTemplateDocument, string wordRepordDocument)
        {
            File.Copy(wordTemplateDocument, wordRepordDocument, true);
        }

        private static string DisplayTemplateSelectDialog()
        {
            var translator = Central.Instance.Translator();
            var templateSelector = new OpenFileDialog
            {
                Title = translator["WordExport.OpenDialog.Title"],
                Filter = translator["WordExport.OpenDialog.Filter"],
                CheckFileExists = true,
                CheckPathExists = true
            };
            // Returns null on cancel, which Run treats as a silent abort.
            return templateSelector.ShowDialog() == DialogResult.OK ? templateSelector.FileName : null;
        }

        private static string DisplaySaveAsDialog(string templatePath)
        {
            var translator = Central.Instance.Translator();
            var fileInfo = new FileInfo(templatePath);
            var initialFolder = fileInfo.DirectoryName;
            // The default name is the template name without its extension, plus the translated
            // suffix and always .docx. For example, a template Bericht.dotx yields Bericht, then
            // the suffix, then .docx, placed in the template's folder.
            var filename = Path.GetFileNameWithoutExtension(fileInfo.Name) + translator["WordExport.AutoName.Suffix"] + ".docx";
            var saveDialog = new SaveFileDialog
            {
                Title = translator["WordExport.SaveDialog.Title"],
                Filter = translator["WordExport.SaveDialog.Filter"],
                CheckPathExists = true,
                InitialDirectory = initialFolder,
                FileName = filename
            };
            return saveDialog.ShowDialog() == DialogResult.OK ? saveDialog.FileName : null;
        }

        /// <summary>
        /// Builds only the parts whose marker occurs in the template and leaves the others null.
        /// The result is EmptyResult only when the risk analysis marker is present and its catalog
        /// has zero groups. With no such marker riskCatalog is null, the lifted comparison null ==
        /// 0 is false, and the export counts as a success. The data comes from
        /// NavBase.Program.CurrentDocument.
        /// </summary>
        private static Tuple<QueryExportDataResult, SollUndIst, RiskCatalog, RelevanceScale, SollUndIstSummary> GetExportData(RiskExportSettings settings,
                                                                                                                              Placeholder[] placeholders)
        {
            var localize = new Localize(id => Central.Instance.Translator()[id]);
            var templateIds = new HashSet<string>(placeholders.Select(p => p.Id));
            var doc = NavBase.Program.CurrentDocument;

            var sollUndIst = templateIds.Contains(SollIstVergleichId)
                                 ? SollUndIstBuilder.PrepareSollUndIstData(VersicherungSollExtensions.DisplayText, VersicherungIstExtensions.DisplayText, SollUndIstVergleichExtensions.ExportDisplayText, localize, settings, doc)
                                 : null;

            var riskCatalog = templateIds.Contains(RisikoAnalyseId)
                                  ? RiskCatalogBuilder.PrepareVerboseRiskAnalysisData(localize, settings, doc)
                                  : null;

            var relevanceScale = templateIds.Contains(RelevanzskalaId)
                                     ? RelevanceScaleBuilder.PrepareRelevanceScale(localize, doc)
                                     : null;

            var sollUndIstSummary = templateIds.Contains(SummarySollIstVergleichId)
                                        ? SollUndIstSummaryBuilder.PrepareSollUndIstSummary(SollUndIstVergleichExtensions.ExportDisplayText, SollUndIstVergleichExtensions.ExportSummaryText, localize, settings, doc)
                                        : null;
            return Tuple.Create(riskCatalog?.Groups.Length == 0 ? QueryExportDataResult.EmptyResult : QueryExportDataResult.Success, sollUndIst, riskCatalog, relevanceScale, sollUndIstSummary);
        }

        /// <summary>
        /// Placeholders are replaced in the order LocatePlaceholders returned them, and a marker
        /// that occurs twice is filled twice from the same data object. An id outside the four
        /// constants throws NotSupportedException, which Run's IOException handler does not catch.
        /// </summary>
        private static void InsertExportDataIntoPlaceholders(Tuple<int, string>[] styleIds, Placeholder[] placeholders, SollUndIst sollUndIst, RiskCatalog riskCatalog,
                                                             RelevanceScale relevanceScale, SollUndIstSummary sollUndIstSummary)
        {
            foreach (var placeholder in placeholders)
            {
                switch (placeholder.Id)
                {
                    case SollIstVergleichId:
                        InsertSollUndIstVergleich(styleIds, sollUndIst, placeholder);
                        break;
                    case RisikoAnalyseId:
                        InsertRiskCatalog(styleIds, riskCatalog, placeholder);
                        break;
                    case RelevanzskalaId:
                        InsertRelevanzSkala(relevanceScale, placeholder);
                        break;
                    case SummarySollIstVergleichId:
                        InsertSollUndIstSummary(sollUndIstSummary, placeholder);
                        break;
                    default:
                        throw new NotSupportedException("Unsupported template id");
                }
            }
        }

        private static void InsertRiskCatalog(Tuple<int, string>[] styleIds, RiskCatalog riskCatalog, Placeholder placeholder)
        {
            // The risk catalog follows the placeholder's governing headline level and puts page
            // breaks between fields.
            var newElements = RiskCatalogGenerator
                           .GenerateRiskCatalog(styleIds, placeholder.GoverningHeadlineLevel, PageBreak.BetweenFields, false, riskCatalog)
                           .ToArray();
            placeholder.Element.ExchangePlaceholderWith(newElements);
        }

        private static void InsertSollUndIstVergleich(Tuple<int, string>[] styleIds, SollUndIst sollUndIst, Placeholder placeholder)
        {
            // Passes a fixed level 2 where InsertRiskCatalog passes the placeholder's governing
            // headline level.
            var newElements = SollUndIstGenerator
                           .GenerateSollUndIst(styleIds, 2, sollUndIst)
                           .ToArray();
            placeholder.Element.ExchangePlaceholderWith(newElements);
        }

        private static void InsertRelevanzSkala(RelevanceScale relevanceScale, Placeholder placeholder)
        {
            // Neither the relevance scale nor the summary receives the headline style list.
            var newElements = RelevanceScaleGenerator.GenerateRelevanceScale(relevanceScale).ToArray();
            placeholder.Element.ExchangePlaceholderWith(newElements);
        }

        private static void InsertSollUndIstSummary(SollUndIstSummary sollUndIstSummary, Placeholder placeholder)
        {
            var newElements = SollUndIstSummaryGenerator.GenerateSollUndIstSummary(sollUndIstSummary).ToArray();
            placeholder.Element.ExchangePlaceholderWith(newElements);
        }

        private static void OpenFolderOfWordDocument(string filepath)
        {
            // The folder is opened only when the report file exists. GetDirectoryName returns null
            // for a root path, and that case is skipped.
            if (File.Exists(filepath))
            {
                var folder = Path.GetDirectoryName(filepath);
                if (folder != null)
                {
                    System.Diagnostics.Process.Start(folder);
                }
            }
        }
    }
}
