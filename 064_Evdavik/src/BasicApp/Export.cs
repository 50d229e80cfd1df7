/*
 * Runs two export commands on the current node under a wait cursor. Any exception goes to the
 * central error handler, and the finally block always restores the cursor. The Excel command
 * exports the selected table, or else every table of the node that has rows; the info returned for
 * the first table is passed into the calls for the rest. The Word command builds the node's tree
 * report, lays out each statement against a graphics context, then hands the report to a DOCX
 * writer.
 */
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Elements.Table;
using ICSharpCode.SharpZipLib.Zip;

namespace Evdavik.BasicApp
{
    public class Export
    {
        private readonly NavBase.Program program;

        public Export(NavBase.Program program)
        {
            this.program = program;
        }

        /// <summary>Exports the selected table, or else all tables of the current node, to Excel.</summary>
        public void CmdExcelExport()
        {
            var doc = NavBase.Program.CurrentDocument;
            try
            {
                // Started inside try so the finally block restores the cursor even when the export
                // throws.
                program.BeginWaitCursor();
                var fnode = program.CurrentNode;
                if (fnode != null)
                {
                    // The graphics context is disposed when the export ends, including on error.
                    using (var gr = NavBase.Program.MainWindow.CreateGraphics())
                    {
                        // A selected table is exported alone; otherwise every non-empty table of
                        // the node is exported.
                        if (fnode.IsTableSelected())
                            excelexport.ExportTable(gr, (TableDef)fnode.GetSelectedTable(), doc);
                        else
                        {
                            var tris = fnode.GetTables();
                            if (tris != null && tris.Length > 0)
                            {
                                excelexport.ExportInfo info = null;
                                if (((TableDef)tris[0].GetTable()).rows.Count > 0)
                                    info = excelexport.ExportTable(gr, (TableDef)tris[0].GetTable(), doc);
                                for (int i = 1; i < tris.Length; i++)
                                    if (((TableDef)tris[i].GetTable()).rows.Count > 0)
                                        excelexport.ExportTable(info, gr, (TableDef)tris[i].GetTable(), doc);
                            }
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                Central.Instance.Get(Sole.ErrorHandler).ReportError(ex);
            }
            finally
            {
                program.EndWaitCursor();
            }
        }

        /// <summary>Writes the report of the current node and its subtree as a Word document.</summary>
        public void CmdWordExport()
        {
            try
            {
                program.BeginWaitCursor();
                var fnode = program.CurrentNode;
                if (fnode != null)
                {
                    var r = fnode.GetTreeReport(new ParagraphCreationArguments(true, fnode.Document));
                    r.SetDocument(fnode.Document);
                    // Document and data are set before layout, so render works on the filled
                    // report.
                    r.SetData();
                    using (var g = NavBase.Program.MainWindow.CreateGraphics())
                    {
                        var a = new RenderLayoutArgs(g, 600, 2000, 0, false, false);
                        // Every statement is rendered before DocxCreator receives the report.
                        foreach (var s in r.Statements()) s.render(a);
                    }
                    var word = new DocxCreator(r);
                    // Nothing is written or shown when NewFile returns false.
                    if (word.NewFile())
                    {
                        word.CreateDocument();
                        word.ShowDocx();
                    }
                }
            }
            catch (System.Exception ex)
            {
                Central.Instance.Get(Sole.ErrorHandler).ReportError(ex);
            }
            finally
            {
                program.EndWaitCursor();
            }
        }
    }
}
