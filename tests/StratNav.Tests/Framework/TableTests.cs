/*
 * Checks three table behaviours: print pagination when one column is wider than the page, deleting
 * a row range that runs past the last row, and how the percent cell editor shows a null value.
 */
using System.Drawing;
using Evdavik.Elements.Table;
using Xunit;

namespace StratNav.Tests
{
    public class TableTests
    {
        [Fact]
        public void PrintAreaWithFirstColumnWiderThanPageGetsOnePagePerColumnGroup()
        {
            // One row and three columns: the first column alone (700) is wider than the 600-unit
            // page, while the other two together take 200.
            var m = new FullTableMatrix(1, 3, typeof(string));
            m.Column[0].width = 700;
            m.Column[1].width = 100;
            m.Column[2].width = 100;
            m.Row[0].height = 20;
            m.PrintArea = new cellRectangle(new Rectangle(0, 0, 3, 1));
            // Pagination is computed here for the given page size, and PageCount and PageArea read
            // its result.
            m.renderprint(new SizeF(600, 1000));

            Assert.Equal(2, m.PageCount());
            // PageArea rectangles count cells: the first page holds column 0 alone, the second
            // holds columns 1 and 2.
            Assert.Equal(new Rectangle(0, 0, 1, 1), m.PageArea(0));
            Assert.Equal(new Rectangle(1, 0, 2, 1), m.PageArea(1));
            // the only row of the area ends its page
            Assert.True(m.PageLastRow(0));
        }

        [Fact]
        public void DeletingRowsPastTheEndRemovesOnlyTheRowsThatExist()
        {
            var m = new FullTableMatrix(3, 1, typeof(string));
            m[0, 0].Value = "a";
            m[1, 0].Value = "b";
            m[2, 0].Value = "c";

            // Asks for two rows from index 2 of a three-row matrix; only one row there exists, so
            // one goes and the rest keep their values.
            m.DeleteLine(2, 2);

            Assert.Equal(2, m.Rows);
            Assert.Equal("a", m[0, 0].Value);
            Assert.Equal("b", m[1, 0].Value);
        }

        [Fact]
        public void PercentEditShowsNullAsEmptyText()
        {
            using (var e = new ConvertibleEdit<double?>(new PercentConvertible()))
            {
                e.CellValue = null;
                // Null shows as empty text and reads back as null, not as zero.
                Assert.Equal(string.Empty, e.Text);
                Assert.Null(e.CellValue);
            }
        }
    }
}
