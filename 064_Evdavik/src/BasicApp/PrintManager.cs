/*
 * Builds a print document for the program's current form node. The node is saved first, then
 * header/footer options and a date are stamped on, the program adjusts the document, and the page
 * range is set to all pages. prepareprinting returns null when no node is current or the node
 * produces no document.
 */
using System;
using System.Drawing.Printing;
using global::Evdavik.Nodes;
using global::Evdavik.Render;
using global::Evdavik.Services;

namespace Evdavik.BasicApp;

public class PrintManager : global::Evdavik.Render.PrintManager
{
    protected override void prepareprintdocument(HeadedPrintDocument pd)
    {
        // Hands final customization of the document to the current program object.
        _CentralServices.Program(Central.Instance).prepareprintdocument(pd);
    }

    protected override PrintDocument prepareprinting()
    {
        FormNode cf = _CentralServices.Program(Central.Instance).CurrentNode;
        HeadedPrintDocument pd = null;

        if (cf is not null)
        {
            // Saves the node before createprintdoc builds the document from it.
            cf.Save();
            // Fixed at 1, so the range set below always runs from page 1 to page 1.
            int numpages = 1;
            pd = cf.createprintdoc(pagesettings, numpages);
            if (pd is null)
                return null;
            pd.HeaderFooter = printoptions;
            // The "&l" property gets the current file's last access date, or today's date when
            // there is no file info.
            if (NavBase.Program.CurrentDocumentInformation.CurrentFileInfo is not null)
                pd.SetProp("&l", NavBase.Program.CurrentDocumentInformation.CurrentFileInfo.LastAccessTime.ToShortDateString());
            else
                pd.SetProp("&l", DateTime.Now.ToShortDateString());

            prepareprintdocument(pd);
            if (numpages > 0 & pd is not null)
            {
                if (pagesettings is not null)
                    pd.DefaultPageSettings = pagesettings;
                pd.DocumentName = NavBase.Program.CurrentDocumentName;
                printersettings.MinimumPage = 1;
                printersettings.MaximumPage = numpages;
                printersettings.FromPage = printersettings.MinimumPage;
                printersettings.ToPage = printersettings.MaximumPage;
                printersettings.PrintRange = PrintRange.AllPages;

                // Assigns the same settings object to both the document and its default page
                // settings.
                pd.PrinterSettings = printersettings;
                pd.DefaultPageSettings.PrinterSettings = printersettings;
            }
        }

        return pd;
    }
}
