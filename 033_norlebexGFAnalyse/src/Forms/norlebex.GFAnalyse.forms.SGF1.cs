/*
 * Edits a list of business fields in a seven-column table, with a side toolbar for inserting,
 * deleting and moving rows. SetData builds a fresh matrix from the list and remembers the list and
 * the currency format, while GetData copies the table's cell values back into the list's entries.
 * Every toolbar action first calls GetData so pending cell edits survive, then changes the list,
 * then calls SetData to rebuild the table. SetData must therefore have run before the toolbar is
 * used. Focus changes and each rebuild refresh which toolbar buttons are enabled.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Microsoft.VisualBasic.CompilerServices;

using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Elements.Table;
using Evdavik.Formatting;

using teldarel.common;

namespace norlebex.GFAnalyse.forms
{
    public class SGF1 : Evdavik.BaseCtrl.BaseControl
    {
        /// <summary>
        /// Remembered by SetData and reused when toolbar actions rebuild the table.
        /// </summary>
        protected Geschaeftsfelder m_data;
        protected INumberConvertible<double> m_currency;
        private System.ComponentModel.IContainer components;

        internal HeadedTable HeadedTable1 { get; set; }

        internal TableTools toolbar { get; set; }

        public SGF1()
        {
            InitializeComponent();

            HeadedTable1.table.FocusChanged += FocusChanged;
            toolbar.ButtonClick += toolbar_ButtonClick;
        }

        private void DeleteLine(int line)
        {
            var translator = global::Evdavik.Services._CentralServices.Translator(global::Evdavik.Central.Instance);
            // Asks for confirmation only when the general option requests it; any answer other
            // than Yes leaves the data untouched.
            if (Evdavik.Aggr.GeneralOptions.CurrentInstance.confirmdelete)
            {
                if (MessageBox.Show(
                    translator["VC.GeschäftsfeldLöschen"],
                    Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    !=
                    System.Windows.Forms.DialogResult.Yes)
                {
                    return;
                }
            }

            GetData(m_data);
            m_data.Delete(line);
            SetData(m_data, m_currency);
        }

        private void FocusChanged(TableView.FocusDirection direction, Point focus)
        {
            UpdateToolbar(focus);
        }

        public void GetData(Geschaeftsfelder data)
        {
            // Column order matches SetData: lang, wachstumsrate, umsatz, umsatzrendite,
            // kapitalbedarf, WACC, marktwachstum.
            FullTableMatrix m = (FullTableMatrix)HeadedTable1.matrix;
            // Rows are read up to data.Length, so the matrix needs at least that many rows, which
            // it has when SetData built it from the same list.
            for (int n = 0; n < data.Length; n++)
            {
                SGF s = data[n];
                s.lang = Conversions.ToString(m[n, 0].Value);
                s.wachstumsrate = Conversions.ToDouble(m[n, 1].Value);
                s.umsatz = Conversions.ToDouble(m[n, 2].Value);
                s.umsatzrendite = Conversions.ToDouble(m[n, 3].Value);
                s.kapitalbedarf = Conversions.ToDouble(m[n, 4].Value);
                s.WACC = Conversions.ToDouble(m[n, 5].Value);
                s.marktwachstum = Conversions.ToDouble(m[n, 6].Value);
            }
        }

        private void InsertAbove(int line)
        {
            GetData(m_data);
            m_data.InsertAt(line);
            SetData(m_data, m_currency);
        }

        private void InsertBelow(int line)
        {
            GetData(m_data);
            m_data.InsertAt(line + 1);
            SetData(m_data, m_currency);
        }

        private void LineDown(int line)
        {
            // The focus is read before rebuilding so it can be moved along with the row
            // afterwards.
            Point tcp = HeadedTable1.table.CellFocus;

            GetData(m_data);
            // Only a row with another row below it may move down; with 3 rows, row 2 stays in
            // place.
            if (line >= 0 & line < m_data.Length - 1)
            {
                SGF temp = m_data[line + 1];
                m_data[line + 1] = m_data[line];
                m_data[line] = temp;
                SetData(m_data, m_currency);
                // The focused cell follows the moved row.
                tcp.Y++;
                HeadedTable1.table.CellFocus = tcp;
            }
        }

        private void LineUp(int line)
        {
            Point tcp = HeadedTable1.table.CellFocus;

            GetData(m_data);
            // Row 0 cannot move up, and positions outside the list are ignored.
            if (line > 0 & line < m_data.Length)
            {
                SGF temp = m_data[line - 1];
                m_data[line - 1] = m_data[line];
                m_data[line] = temp;
                SetData(m_data, m_currency);
                tcp.Y--;
                HeadedTable1.table.CellFocus = tcp;
            }
        }

        public void SetData(Geschaeftsfelder data, INumberConvertible<double> currency)
        {
            var translator = global::Evdavik.Services._CentralServices.Translator(global::Evdavik.Central.Instance);
            // The name column holds strings and the six figure columns hold floats, so the list's
            // doubles are narrowed for display.
            FullTableMatrix m = new FullTableMatrix(data.Length, new[] { typeof(string), typeof(float), typeof(float), typeof(float), typeof(float), typeof(float), typeof(float) });
            m.Column[0].name = translator["VC.Geschaeftsfeld"];
            m.Column[0].width = 200;
            m.Column[1].name = translator["VC.Wachstumsrate"];
            m.Column[1].width = 120;
            m.Column[2].name = translator["VC.Umsatz"];
            m.Column[2].width = 100;
            m.Column[3].name = translator["VC.EBIT-Marge"];
            m.Column[3].width = 100;
            m.Column[4].name = translator["VC.Kapitalbedarf"];
            m.Column[4].width = 100;
            m.Column[5].name = translator["VC.WACC"];
            m.Column[5].width = 100;
            m.Column[6].name = translator["VC.Marktwachstum"];
            m.Column[6].width = 110;
            for (int n = 0; n < data.Length; n++)
            {
                m[n, 0].Value = data[n].lang;
                m[n, 1].Value = (float)data[n].wachstumsrate;
                m[n, 1].align = System.Drawing.ContentAlignment.MiddleRight;
                // Percentage columns 1, 3, 5 and 6 share one percent format, while columns 2 and 4
                // use the currency format passed in.
                m[n, 1].FormatString = teldarel.common.currency.percentoneoptionaldigit;
                m[n, 2].Value = (float)data[n].umsatz;
                m[n, 2].FormatString = currency;
                m[n, 2].align = System.Drawing.ContentAlignment.MiddleRight;
                m[n, 3].Value = (float)data[n].umsatzrendite;
                m[n, 3].FormatString = teldarel.common.currency.percentoneoptionaldigit;
                m[n, 3].align = System.Drawing.ContentAlignment.MiddleRight;
                m[n, 4].Value = (float)data[n].kapitalbedarf;
                m[n, 4].align = System.Drawing.ContentAlignment.MiddleRight;
                m[n, 4].FormatString = currency;
                m[n, 5].Value = (float)data[n].WACC;
                m[n, 5].align = System.Drawing.ContentAlignment.MiddleRight;
                m[n, 5].FormatString = teldarel.common.currency.percentoneoptionaldigit;
                m[n, 6].Value = (float)data[n].marktwachstum;
                m[n, 6].align = System.Drawing.ContentAlignment.MiddleRight;
                m[n, 6].FormatString = teldarel.common.currency.percentoneoptionaldigit;
            }

            HeadedTable1.RowHeader.Width = 20;
            // Assigning the new matrix replaces the old table contents; the list and the currency
            // are stored only after the table is built.
            HeadedTable1.matrix = m;
            HeadedTable1.ColumnHeader.WordWrap = true;
            HeadedTable1.PerformLayout();
            m_data = data;
            m_currency = currency;
            UpdateToolbar(HeadedTable1.table.CellFocus);
        }

        private void toolbar_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            switch ((string)e.Button.Tag)
            {
                case "InsertAfter": InsertBelow(HeadedTable1.table.CellFocus.Y); break;
                case "InsertBefore": InsertAbove(HeadedTable1.table.CellFocus.Y); break;
                // Appends by inserting after the last row; with an empty table, Rows - 1 is -1 and
                // the insert lands at position 0.
                case "AddLine": InsertBelow(HeadedTable1.matrix.Rows - 1); break;
                case "DeleteLine": DeleteLine(HeadedTable1.table.CellFocus.Y); break;
                case "MoveUp": LineUp(HeadedTable1.table.CellFocus.Y); break;
                case "MoveDown": LineDown(HeadedTable1.table.CellFocus.Y); break;
            }
        }

        private void UpdateToolbar(Point focus)
        {
            // A negative Y means no row has focus, so row actions are disabled. Moving up needs a
            // row above, and moving down needs a row below.
            toolbar.DeleteLine.Enabled = focus.Y >= 0;
            toolbar.InsertBefore.Enabled = focus.Y >= 0;
            toolbar.InsertAfter.Enabled = focus.Y >= 0;
            toolbar.MoveUp.Enabled = focus.Y >= 1;
            toolbar.MoveDown.Enabled = focus.Y >= 0 & focus.Y < HeadedTable1.matrix.Rows - 1;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            HeadedTable1 = new HeadedTable();
            toolbar = new TableTools();
            SuspendLayout();
            HeadedTable1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            HeadedTable1.Location = new System.Drawing.Point(44, 14);
            HeadedTable1.matrix = null;
            HeadedTable1.Name = "HeadedTable1";
            HeadedTable1.Size = new System.Drawing.Size(645, 232);
            HeadedTable1.TabIndex = 0;
            HeadedTable1.title = "";
            toolbar.ButtonSize = new System.Drawing.Size(22, 22);
            toolbar.Cursor = System.Windows.Forms.Cursors.IBeam;
            toolbar.Dock = System.Windows.Forms.DockStyle.None;
            toolbar.DropDownArrows = true;
            toolbar.Location = new System.Drawing.Point(7, 14);
            toolbar.Name = "toolbar";
            toolbar.ShowToolTips = true;
            toolbar.Size = new System.Drawing.Size(29, 171);
            toolbar.TabIndex = 1;
            AutoScroll = true;
            Controls.AddRange(new System.Windows.Forms.Control[] { toolbar, HeadedTable1 });
            Name = "SGF1";
            Size = new System.Drawing.Size(697, 258);
            ResumeLayout(false);
        }
    }
}
