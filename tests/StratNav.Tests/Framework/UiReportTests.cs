/*
 * Exercises report, rendering, Excel import and favourites code by calling protected handlers
 * directly instead of going through a window. Test subclasses expose OnBeginPrint/OnPrintPage and
 * OnPaint, so a report's layout and a control's painting land on in-memory bitmaps that the tests
 * then inspect. The Excel test writes a workbook to the temp folder with ClosedXML and reads it
 * back through SelectExcelTable. The favourite tests take the navigator from Central.Instance,
 * which the constructor fills before every test. The favourite-tree test builds FavouriteTreeNode
 * wrappers by hand to mirror a FavoriteFolder's items.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using Evdavik;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.ExcImport;
using Evdavik.Render;
using HistNav;
using Xunit;

namespace StratNav.Tests
{
    public class UiReportTests
    {
        // The program's service registrations (translator, navigator, ...) are made by
        // NavBase.Program's static constructor, as at start-up.
        public UiReportTests() => System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);

        /// <summary>
        /// Renders a three-row table whose cells read "Zeile 0" to "Zeile 2". It assigns the
        /// inherited table field on each render, then draws it onto the layout's graphics.
        /// </summary>
        class Rows : TableRenderInfo
        {
            public override void RenderTable(RenderLayoutArgs r)
            {
                table = new TableDef();
                for (int i = 0; i < 3; i++) table.AddRow().AddCell("Zeile " + i, false);
                table.Render(r.g);
            }
        }

        // Mono has no printer, so PrintDocument.Print cannot run; the document's begin-print and
        // page steps are driven onto a bitmap page, as a preview controller does.
        class PreviewDoc : HeadedPrintDocument
        {
            public PreviewDoc() : base(null) { }
            /// <summary>
            /// Calls the begin-print step once, then renders each page onto a fresh 850x1100 bitmap
            /// with a 750x1000 margin rectangle at (50,50). It stops when the document reports no
            /// more pages. The cap of 10 keeps a document that always sets HasMorePages from
            /// looping forever. It returns the number of pages rendered, which is at least 1.
            /// </summary>
            public int Preview()
            {
                OnBeginPrint(new PrintEventArgs());
                int pages = 0;
                bool more;
                do
                {
                    using (var bmp = new Bitmap(850, 1100))
                    using (var g = Graphics.FromImage(bmp))
                    {
                        var e = new PrintPageEventArgs(g, new Rectangle(50, 50, 750, 1000), new Rectangle(0, 0, 850, 1100), new PageSettings());
                        OnPrintPage(e);
                        // Read while the page's graphics are still alive. Each page gets its own
                        // bitmap, so nothing drawn carries over between pages.
                        more = e.HasMorePages;
                    }
                    pages++;
                } while (more && pages < 10);
                return pages;
            }
        }

        [Fact]
        public void ReportWithTitleTableAndChartPrintsToPage()
        {
            // A paragraph of three items: a label, the three-row table and a chart capped at
            // 450x200. All three are expected on one page, so PageInfo holds one page with three
            // items, and the paragraph maps to page 1.
            var p = new Paragraph(new RenderInfo[] { new LabelRenderInfo { text = "Titel" }, new Rows(), new ChartRenderInfo { chart = new ChartDef(), MaxSize = new Point(450, 200) } }, null);
            var report = new Report(p);
            var pd = new PreviewDoc();
            // The report is attached before Preview, so the begin-print and page steps that
            // Preview drives have the report to lay out.
            report.SetPrintDocument(pd, Microsoft.VisualBasic.TriState.False);
            Assert.Equal(1, pd.Preview());
            Assert.Single(report.PageInfo);
            Assert.Equal(3, report.PageInfo[0].items.Count);
            Assert.Equal(new[] { 1 }, report.ParagraphPages);
        }

        /// <summary>
        /// A fixed 50x30 item that draws nothing, so any pixel painted in the control comes from
        /// the control itself, such as the selection outline.
        /// </summary>
        class Box : RenderInfo
        {
            public override SizeF size => new SizeF(50, 30);
            public override void Draw(Graphics g, int page, bool print) { }
            public override void render(RenderLayoutArgs r) { }
        }

        class PaintedControl : RenderControl
        {
            public PaintedControl(RenderInfo ri) : base(ri) { }
            /// <summary>
            /// The clip rectangle is 100x60, the full size of the bitmap used by the test.
            /// </summary>
            public void PaintOn(Graphics g) => OnPaint(new System.Windows.Forms.PaintEventArgs(g, new Rectangle(0, 0, 100, 60)));
        }

        [Fact]
        public void SelectionOutlineIsZoomedWithItsItem()
        {
            // Selected is set on the item and zoom on the control. At zoom 2 the 50x30 item spans
            // the whole 100x60 bitmap.
            var c = new PaintedControl(new Box { Selected = true }) { zoom = 2f };
            using (var bmp = new Bitmap(100, 60))
            {
                using (var g = Graphics.FromImage(bmp)) c.PaintOn(g);
                // The item is 50x30, so at zoom 2 its outline's right edge lies near x = 98.
                bool right = false;
                // Scans columns 90 to 99 over the full height for any pixel with non-zero alpha. A
                // new bitmap starts fully transparent, so a hit means something was drawn there.
                // Unzoomed, the outline would end near x = 49 instead.
                for (int x = 90; x < 100; x++)
                    for (int y = 0; y < 60; y++)
                        right |= bmp.GetPixel(x, y).A != 0;
                Assert.True(right);
            }
        }

        [Fact]
        public void ExcelRangeIsImportedIntoTable()
        {
            // Values go into B2, C2 and B3, leaving C3 empty, so the range B2:C3 is 2x2 with one
            // blank cell.
            var file = Path.Combine(Path.GetTempPath(), "uireport-import.xlsx");
            using (var wb = new ClosedXML.Excel.XLWorkbook())
            {
                var ws = wb.AddWorksheet("Daten");
                ws.Cell("B2").Value = 1.5;
                ws.Cell("C2").Value = "x";
                ws.Cell("B3").Value = 2;
                wb.SaveAs(file);
            }
            // The workbook is opened in the application that GetExcel returns, before the form
            // picks it by file name and sheet name.
            var exc = SelectExcelTable.GetExcel();
            exc.Workbooks.Open(file);
            using (var f = new SelectExcelTable(exc))
            {
                f.Workbookname = Path.GetFileName(file);
                f.Worksheetname = "Daten";
                // B2:C3 gives 2 rows and 2 columns. Its top-left cell B2 is column 2, row 2, which
                // ImportOffset is expected to report as (2, 2); t[0,0] is B2's 1.5 and t[0,1] is
                // C2's "x".
                f.Range.Text = "B2:C3";
                var t = f.ImportedTable();
                Assert.Equal(2, t.GetLength(0));
                Assert.Equal(2, t.GetLength(1));
                Assert.Equal(1.5, System.Convert.ToDouble(t[0, 0]));
                Assert.Equal("x", t[0, 1]);
                Assert.Equal(new Point(2, 2), f.ImportOffset);
            }
        }

        [Fact]
        public void FavouriteGoesToNode()
        {
            var gov = Central.Instance.Get(NavBase.Program.NavigatorKey);
            var log = new List<string>();
            var a = new UiNavigationTests.Target("a", log);
            var b = new UiNavigationTests.Target("b", log);
            // Making a current first means reaching b takes a real move, so Current being b shows
            // that the favourite navigated.
            gov.NavigateTo(null, a);
            // A favourite built around b is expected to navigate through the same registered
            // navigator. Its NodeTitle is expected to be b's title, "b".
            new Favorite(b).NavigateTo();
            Assert.Same(b, gov.Current);
            Assert.Equal("b", new Favorite(b).NodeTitle);
        }

        [Fact]
        public void FavouriteDroppedNextToItselfStays()
        {
            var folder = new FavoriteFolder("f");
            var a = new FavoriteFolder("a");
            folder.AddItem(a);
            folder.AddItem(new FavoriteFolder("b"));
            var root = new FavouriteTreeNode(folder);
            var node = new FavouriteTreeNode(a);
            root.Nodes.Add(node);
            // The tree nodes mirror the folder's two items in the same order: a at index 0 and b
            // at index 1.
            root.Nodes.Add(new FavouriteTreeNode(folder.Favourites[1]));

            // Drops node next to itself, since the drop data names node both as the dragged item
            // and as the target. The expected outcome is no change: node stays first, the count
            // stays 2 and the folder order is untouched.
            root.ParentInsertChildBefore(new DDT.DropData(node, System.Windows.Forms.DragDropEffects.Move, node));

            Assert.Same(node, root.Nodes[0]);
            Assert.Equal(2, root.Nodes.Count);
            Assert.Same(a, folder.Favourites[0]);
        }
    }
}
