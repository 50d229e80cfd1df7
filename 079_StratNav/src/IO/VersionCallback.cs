/*
 * Reads a stream into an Evdavik XML-based document and wraps the base document handler: a static
 * DisableSaving switch makes CanDiscard agree after an information prompt, FileSaveAs saves under
 * a new name with the current document's file type, and each successful load ends with
 * RisikenMitReferrerAnpassen on the current document.
 */
using System;
using System.IO;

namespace StratNav.IO
{
    public class DocumentStreamer : Evdavik.BasicApp.DocumentStreamer
    {
        public DocumentStreamer()
        {
        }

        /// <summary>
        /// Builds the document from the Gouvernour template, loads the stream under the fixed name
        /// "Filename" rather than a real path, then calls LoadData; crn is unused, and
        /// ImportRisiken casts the returned object to IDocument.
        /// </summary>
        public override object DoFileRead(Stream str, Evdavik.BasicApp.IBaseStream crn)
        {
            Evdavik.Documents.XMLBasedDocument doc = new Evdavik.Documents.XMLBasedDocument(Evdavik.Documents.Gouvernour.Template);
            doc.Load(str, "Filename");
            doc.LoadData();
            return doc;
        }
    }

    public class DocumentHandler : Evdavik.BasicApp.DocumentHandler
    {
        /// <summary>
        /// Public and static, so one value applies to every handler instance; CanDiscard reads it
        /// on each call.
        /// </summary>
        [Evdavik.Infrastructure.Attributes.ExternalSwitchAttribute("Disable Saving", Category = "Application", ExplicitFullName = "teldarel.kmu.DocumentHandler.DisableSaving")]
        public static bool DisableSaving = false;

        static DocumentHandler()
        {
            DisableSaving = false;
        }

        public DocumentHandler(string DefaultFilename, string DefaultExtension, Evdavik.BasicApp.IDocumentStreamer DocumentStreamer, Evdavik.BasicApp.IMainWindow mw, Evdavik.BasicApp.CurrentDocument doc, string AppName)
            : base(DefaultFilename, DefaultExtension, DocumentStreamer, doc, mw, AppName)
        {
            // Takes the lock-file option from the FileHandlingOptions stored under their default
            // settings name and stores it in the inherited lockfile field.
            var settings = Evdavik.Services._CentralServices.Settings(Evdavik.Central.Instance).Get<Evdavik.BasicApp.FileHandlingOptions>(Evdavik.BasicApp.FileHandlingOptions.DefaultSettingsName) as Evdavik.BasicApp.FileHandlingOptions;
            this.lockfile = settings.LockFile;
        }

        public override bool CanDiscard()
        {
            if (DisableSaving)
            {
                Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("MsgBox.SaveDeactivatedDiscarded", Evdavik.ConsoleCategory.Information);
                return true;
            }
            return base.CanDiscard();
        }

        //Manuelles Speichern unter...: Erzeugt einen neuen Dateistream mit neuem Dateinamen

        public void FileSaveAs(string newname)
        {
            try
            {
                // The file type comes from the current document's information, not from newname;
                // any exception is reported through the central error handler and not rethrown.
                Evdavik.BasicApp.FileType ft = (Evdavik.BasicApp.FileType)Evdavik.Services._DocumentsExtension.CurrentDocumentInformation(Evdavik.Central.Instance).FileType;
                DoFileSave(newname, ft);
            }
            catch (Exception ex)
            {
                Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(ex);
            }
        }

        public override void OnSuccessfullLoad(FileInfo filename, Evdavik.BasicApp.FileType FileType)
        {
            base.OnSuccessfullLoad(filename, FileType);
            // Runs after the base handling, on the document that CurrentDocumentInformation
            // reports at that point.
            norlebex.Risiken.Dateinachbearbeitung.RisikenMitReferrerAnpassen(Evdavik.Services._DocumentsExtension.CurrentDocumentInformation(Evdavik.Central.Instance).Document);
        }
    }
}
