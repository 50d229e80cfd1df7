/*
 * Displays and edits a correlation matrix in a Telerik grid running in virtual mode. Setting
 * Matrix rebuilds the grid from its labels: one pinned, read-only label column plus one data
 * column per label except the last, and one row per label except the first. Cell values are pulled
 * in OnCellValueNeeded and written back in OnCellValuePushed, and both map grid cell (row, column)
 * to matrix entry (row, column - 1). GetCellStyle is the single rule shared by display, editing
 * and coloring. Only cells with column - 1 <= row hold numbers, while the cells above them stay
 * blank and gray. The formatting handlers are attached in OnLoad.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using Evdavik.Formatting;
using Telerik.WinControls;
using Telerik.WinControls.UI;

namespace norlebex.Risiken.Korrelation
{
    public class KorrelationGridView : RadGridView
    {
        enum CellStyle
        {
            Invalid,
            RowHeader,
            Number,
            Blank
        }

        /// <summary>
        /// Backing field whose setter rebuilds the grid; assigning null leaves the grid empty.
        /// </summary>
        private KorrelationData matrix;

        public KorrelationData Matrix
        {
            get { return matrix; }
            set
            {
                matrix = value;
                Setup(value?.Label);
            }
        }

        public KorrelationGridView()
        {
            ShowColumnHeaders = true;
            ShowRowHeaderColumn = false;
            ShowFilteringRow = false;
            ShowGroupPanel = false;
            AllowAddNewRow = false;
            AllowEditRow = true;
            AllowDragToGroup = false;
            AllowDeleteRow = false;
            AllowColumnReorder = false;
            AllowRowReorder = false;
            AllowColumnResize = true;
            AllowSearchRow = false;
            MinimumSize = new Size(100, 100);
        }

        // set up grid view content
        private void Setup(string[] label)
        {
            // Clearing happens before the null check, so a null label array leaves the grid with
            // no columns or rows.
            Columns.Clear();
            Rows.Clear();
            if (label == null)
            {
                return;
            }

            GridViewTextBoxColumn columA = new GridViewTextBoxColumn
            {
                HeaderText = string.Empty,
                TextAlignment = ContentAlignment.MiddleLeft,
                AllowSort = false,
                Width = 100,
                ReadOnly = true,
                IsPinned = true
            };
            Columns.Add(columA);

            // With four labels there are three data columns, headed by label[0] to label[2], and
            // three rows, whose headers come from GetLabel(1) to GetLabel(3).
            for (int col = 0; col < label.Length - 1; col++)
            {
                GridViewTextBoxColumn columnData = new GridViewTextBoxColumn
                {
                    HeaderText = label[col],
                    TextAlignment = ContentAlignment.MiddleRight,
                    AllowSort = false,
                    Width = 70
                };
                Columns.Add(columnData);
            }

            // In virtual mode the grid stores no values and asks for each one through
            // OnCellValueNeeded.
            VirtualMode = true;
            RowCount = label.Length - 1;
        }

        private CellStyle GetCellStyle(int row, int column)
        {
            if (row < 0 || column < 0)
            {
                return CellStyle.Invalid;
            }
            if (column == 0)
            {
                return CellStyle.RowHeader;
            }
            // For example, at row 1, column 2 gives 1 <= 1 and is a number, while column 3 gives 2
            // > 1 and is blank.
            if (column - 1 <= row)
            {
                return CellStyle.Number;
            }

            return CellStyle.Blank;
        }

        protected override void OnLoad(Size desiredSize)
        {
            base.OnLoad(desiredSize);
            // Subscribed here rather than in the constructor, so the formatting only starts once
            // the grid has loaded.
            this.CellFormatting += this.GridControl_CellFormatting;
            this.ViewCellFormatting += GridControl_ViewCellFormatting;
        }

        protected void GridControl_CellFormatting(object sender, CellFormattingEventArgs e)
        {
            CellStyle cellStyle = GetCellStyle(e.RowIndex, e.ColumnIndex);
            if (cellStyle == CellStyle.Blank)
            {
                e.CellElement.SetThemeValueOverride(VisualElement.BackColorProperty, Color.DarkGray, string.Empty);
            }
            else
            {
                // Every non-blank cell is explicitly set back to white, so a cell element reused
                // for another position does not keep a gray override.
                e.CellElement.SetThemeValueOverride(VisualElement.BackColorProperty, Color.White, string.Empty);
            }
        }


        protected void GridControl_ViewCellFormatting(object sender, CellFormattingEventArgs e)
        {
            if (e.Row is GridViewTableHeaderRowInfo)
            {
                e.CellElement.TextWrap = true;
                // The header row is given 40 px and wrapped text, so long labels fit in the 70 px
                // columns.
                e.Row.Height = 40;
            }
        }

        protected override void OnCellBeginEdit(object sender, GridViewCellCancelEventArgs e)
        {
            base.OnCellBeginEdit(sender, e);
            if (GetCellStyle(e.RowIndex, e.ColumnIndex) != CellStyle.Number)
            {
                // Stops edits on label and blank cells, which is why OnCellValuePushed can treat
                // those cells as impossible.
                e.Cancel = true;
            }
        }

        protected override void OnCellValuePushed(object sender, GridViewCellValueEventArgs e)
        {
            if (GetCellStyle(e.RowIndex, e.ColumnIndex) != CellStyle.Number)
            {
                throw new InvalidOperationException("cell should not be editable");
            }

            double value;
            try
            {
                // Input that cannot be parsed is ignored, and the matrix keeps its previous value.
                value = Matrix.Format.Parse((string)e.Value, true);
            }
            catch (FormatException)
            {
                // user entered nonnumeric symbols
                return;
            }
            catch (Exception)
            {
                return;
            }
            // range-check
            if (value >= -1 && value <= 1)
            {
                // Values outside [-1, 1] are dropped without notice. For example, 1.5 is ignored,
                // while -0.3 in grid cell (2, 1) is stored at Matrix[2, 0].
                Matrix[e.RowIndex, e.ColumnIndex - 1] = value;
            }
        }

        protected override void OnCellValueNeeded(object sender, GridViewCellValueEventArgs e)
        {
            base.OnCellValueNeeded(sender, e);
            switch (GetCellStyle(e.RowIndex, e.ColumnIndex))
            {
                case CellStyle.RowHeader:
                    // The row header is one label further along than the row index, so row 0 shows
                    // GetLabel(1).
                    e.Value = Matrix.GetLabel(e.RowIndex + 1);
                    break;
                case CellStyle.Blank:
                    e.Value = null;
                    break;
                case CellStyle.Number:
                    // Numbers are shown through the same Format object that OnCellValuePushed uses
                    // for parsing.
                    e.Value = Matrix.Format.Format(Matrix[e.RowIndex, e.ColumnIndex - 1], false);
                    break;
                default: // includes Invalid
                    e.Value = null;
                    break;
            }
        }

        protected override void OnDataError(object sender, GridViewDataErrorEventArgs e)
        {
            if (e.Exception is FormatException)
            {
                // Only FormatException errors are cancelled here. Other data errors are left as
                // they are.
                e.Cancel = true;
            }
        }
    }
}
