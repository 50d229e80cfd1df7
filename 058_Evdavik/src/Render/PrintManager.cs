/*
 * Base for the page setup, print and print preview commands; a subclass supplies the PrintDocument
 * through prepareprinting, and a null result makes print and preview do nothing. The constructor
 * stores each new instance as the static Instance, so the last one built wins, and creates the
 * PrinterSettings handed to both dialogs. Page settings are fetched from the central settings
 * store on every read, while header and footer options are read once from the Printing setting and
 * cached. Each command wraps any exception, including those from the subclass, in an
 * InvalidOperationException with a German message.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing.Printing;
using Evdavik.Elements;

namespace Evdavik.Render
{
    public abstract class PrintManager
    {
        private static PrintManager pm;
        public Form ParentForm;
        public static readonly SettingsKey<PageSettings> SettingsKey = "PageSettings";
        protected PageSettings m_pagesettings;
        private PrinterSettings m_printer;
        protected HeaderFooter m_printoptions;

        protected abstract PrintDocument prepareprinting();

        public static PrintManager Instance => pm;

        public PageSettings pagesettings
        {
            get
            {
                // Re-read on every access; when none are stored a new PageSettings is created and
                // stored, so later reads find it.
                m_pagesettings = Central.Instance.Get<ISettings>(Sole.Settings).Get<PageSettings>(SettingsKey);
                if (m_pagesettings == null)
                {
                    m_pagesettings = new PageSettings();
                    Central.Instance.Get<ISettings>(Sole.Settings).Set(SettingsKey, m_pagesettings);
                }
                if (m_pagesettings == null)
                    throw new InvalidProgramException("PageSettings not configured");
                return m_pagesettings;
            }
        }

        protected virtual PrinterSettings printersettings => m_printer;

        public virtual HeaderFooter printoptions
        {
            // Falls back to a new HeaderFooter when the Printing setting is missing; setting null
            // makes the next read load it again.
            get => m_printoptions ?? (m_printoptions = Evdavik.Services._CentralServices.Settings(Central.Instance).Get<HeaderFooter>("Printing") ?? new HeaderFooter());
            set => m_printoptions = value;
        }

        public PrintManager()
        {
            pm = this;
            m_printer = new PrinterSettings();
        }

        public void CmdPageSetup()
        {
            try
            {
                var psd = new PageSetupDialog();
                psd.ShowHelp = false;
                psd.PageSettings = pagesettings;
                psd.PrinterSettings = printersettings;
                // In metric regions the margins are converted into tenths of a millimetre before
                // the dialog is shown. After a cancel they are converted back to display units.
                // Mono's dialog converts them itself, so under Mono they are left as they are.
                var metric = System.Globalization.RegionInfo.CurrentRegion.IsMetric && Type.GetType("Mono.Runtime") == null;
                if (metric)
                    pagesettings.Margins = PrinterUnitConvert.Convert(pagesettings.Margins, PrinterUnit.Display, PrinterUnit.TenthsOfAMillimeter);
                if (psd.ShowDialog() != DialogResult.Cancel || !metric)
                    return;
                pagesettings.Margins = PrinterUnitConvert.Convert(pagesettings.Margins, PrinterUnit.TenthsOfAMillimeter, PrinterUnit.Display);
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Fehler beim Drucken", ex);
            }
        }

        public void CmdPrint()
        {
            try
            {
                var printDocument = prepareprinting();
                if (printDocument == null)
                    return;
                var printDialog = new PrintDialog();
                printDialog.Document = printDocument;
                printDialog.ShowHelp = true;
                var pm = this;
                // The help button is shown and its requests go to the virtual
                // OnPrintHelpRequested, which does nothing unless overridden.
                printDialog.HelpRequest += pm.OnPrintHelpRequested;
                printDialog.PrinterSettings = printersettings;
                printDialog.UseEXDialog = true;
                // Printing happens only after OK in the dialog shown over ParentForm.
                if (printDialog.ShowDialog(ParentForm) != DialogResult.OK)
                    return;
                printDocument.Print();
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Fehler beim Drucken", ex);
            }
        }

        public void CmdPrintPreview()
        {
            try
            {
                var printDocument = prepareprinting();
                if (printDocument == null)
                    return;
                var printPreviewDialog = new PrintPreviewDialog()
                {
                    Document = printDocument,
                    UseAntiAlias = true
                };
                // The preview is modal and disposed once it closes.
                printPreviewDialog.ShowDialog();
                printPreviewDialog.Dispose();
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Fehler bei Druckvorschau", ex);
            }
        }

        protected virtual void OnPrintHelpRequested(object sender, EventArgs e) {}

        protected virtual void prepareprintdocument(HeadedPrintDocument pd) { }
    }
}
