/*
 * Edits a risk inventory as a ten-column table, with a toolbar for inserting, deleting and moving
 * rows. SetData stores the inventory and the currency format, then fills a new matrix from the
 * inventory's risks. GetData writes the cells back into the stored inventory's risks. Row edits
 * call GetData before changing the inventory so that pending cell edits are not lost, then call
 * SetData to rebuild the whole table. Toolbar buttons are enabled or disabled from the focused
 * row, refreshed on each focus change and after each rebuild.
 */
using System;
using System.Windows.Forms;
// using norlebex.Risiken.Properties;
using System.Drawing;
using Evdavik.Aggr;
using teldarel.data;
using Evdavik.Attachments;
using Evdavik.Formatting;
using Evdavik.Services;
using Evdavik.Elements.Table;
using Evdavik.Elements.Chart;
using System.ComponentModel;
using Evdavik.BaseCtrl;

namespace norlebex.Risiken
{
    public class FormRisikoInventar : BaseControl
    {
        /// <summary>
        /// Format for the damage column, kept so that every rebuild after a row edit reuses it.
        /// </summary>
        protected INumberConvertible<double> cur;
        /// <summary>
        /// Inventory last passed to SetData; GetData and all row edits work on this instance.
        /// </summary>
        protected Risikoinventar ri;
        private System.ComponentModel.IContainer components;
        internal TableTools toolbar;
        internal HeadedTable HeadedTable1;

        public FormRisikoInventar()
        {
            // Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent();
            // Keeps the toolbar's enabled buttons in step with the focused row.
            this.HeadedTable1.table.FocusChanged += new TableView.FocusChangedHandler(FocusChanged);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolbar = new TableTools();
            this.HeadedTable1 = new HeadedTable();
            this.SuspendLayout();
            // 
            // toolbar
            // 
            this.toolbar.ButtonSize = new System.Drawing.Size(22, 22);
            this.toolbar.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.toolbar.Divider = false;
            this.toolbar.Dock = System.Windows.Forms.DockStyle.None;
            this.toolbar.DropDownArrows = true;
            this.toolbar.Location = new System.Drawing.Point(8, 14);
            this.toolbar.Name = "toolbar";
            this.toolbar.ShowToolTips = true;
            this.toolbar.Size = new System.Drawing.Size(29, 172);
            this.toolbar.TabIndex = 3;
            this.toolbar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolbar_ButtonClick);
            // 
            // HeadedTable1
            // 
            this.HeadedTable1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.HeadedTable1.Location = new System.Drawing.Point(49, 5);
            this.HeadedTable1.matrix = null;
            this.HeadedTable1.Name = "HeadedTable1";
            this.HeadedTable1.Size = new System.Drawing.Size(640, 248);
            this.HeadedTable1.TabIndex = 2;
            this.HeadedTable1.title = "";
            // 
            // FormRisikoInventar
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoScroll = true;
            this.Controls.Add(this.toolbar);
            this.Controls.Add(this.HeadedTable1);
            this.Name = "FormRisikoInventar";
            this.Padding = new System.Windows.Forms.Padding(5);
            this.Size = new System.Drawing.Size(697, 258);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void DeleteLine(int line)
        {
            // Asks for confirmation only when the general delete-confirmation option is on;
            // otherwise the row is removed at once.
            if (GeneralOptions.CurrentInstance.confirmdelete == false || Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Question("MsgBox.DeleteActivity", Evdavik.ConsoleResult.Yes | Evdavik.ConsoleResult.No, Evdavik.ConsoleCategory.Question) == Evdavik.ConsoleResult.Yes)
            {
                // Saves edits in the other rows first, because SetData rebuilds every cell from
                // the inventory.
                GetData(this.ri);
                this.ri.Delete(this.ri.Risiken[line]);
                SetData(this.ri, this.cur);
            }
        }

        private void FocusChanged(TableView.FocusDirection direction, System.Drawing.Point focus)
        {
            this.UpdateToolbar(focus);
        }

        public void GetData(Risikoinventar data)
        {
            // Before the first SetData the matrix is null and nothing is copied back.
            FullTableMatrix T = (FullTableMatrix)this.HeadedTable1.matrix;
            if (T != null)
            {
                foreach (Risiko R in this.ri.Risiken)
                {
                    int rn;

                    // The row number is the risk's first position in the array, so rows and risks
                    // line up as long as each risk appears only once.
                    rn = global::System.Array.IndexOf<Risiko>(this.ri.Risiken, R);
                    R.titel = (string)T[rn, 0].Value;
                    R.erfassungsdatum = (DateTime)T[rn, 1].Value;
                    R.Risikobeschreibung = (string)T[rn, 2].Value;
                    R.Relevanz = new relevanz((int)T[rn, 3].Value);
                    // Only the damage scenario at index 2 is edited, so every risk needs at least
                    // three entries in schaeden.
                    R.schaeden[2].beschreibung = (string)T[rn, 4].Value;
                    R.schaeden[2].haeufigkeit = (double)T[rn, 5].Value;
                    R.schaeden[2].Damage.FixedValue = (double)T[rn, 6].Value;
                    // The attachment list is replaced on each save, so only the single attachment
                    // shown in column 9 is kept.
                    R.attId = new AttList();
                    // Only the first preventive measure is edited; one is created when none exists
                    // yet.
                    if (R.praeventiv.count == 0)
                        R.praeventiv.Add(new PraeventiveMassnahme());
                    R.praeventiv[0].bezeichnung = (string)T[rn, 8].Value;
                    if (string.IsNullOrEmpty((string)T[rn, 9].Value) == false)
                        R.attId.Add((string)T[rn, 9].Value);
                    // An empty range cell leaves the existing range untouched; otherwise the text
                    // is parsed into the existing or a new RangeSelection.
                    if (string.IsNullOrEmpty((string)T[rn, 7].Value) == false)
                    {
                        if (R.ValidRange == null)
                            R.ValidRange = new RangeSelection();
                        R.ValidRange.TryParse((string)T[rn, 7].Value);
                    }
                }
            }
        }

        private void InsertAbove(int line)
        {
            GetData(this.ri);
            bool sourceDeleted = false;
            // Inserts a new empty risk before the focused one, so the new row takes the focused
            // row's index.
            this.ri.InsertBefore(new Risiko(), this.ri.Risiken[line], ref sourceDeleted);
            SetData(this.ri, this.cur);
        }

        private void InsertBelow(int line)
        {
            GetData(this.ri);
            if ((line + 1) >= this.ri.Risiken.Length)
            {
                Risiko r = new Risiko();
                this.ri.add(ref r);
            }
            else
            {
                bool sourceDeleted = false;
                this.ri.InsertBefore(new Risiko(), this.ri.Risiken[line + 1], ref sourceDeleted);
            }
            SetData(this.ri, this.cur);
        }

        private void LineDown(int line)
        {
            System.Drawing.Point CellFocus = this.HeadedTable1.table.CellFocus;
            GetData(this.ri);
            if (((line >= 0) & (line < (this.ri.Risiken.Length - 1))))
            {
                this.ri.Swap(line, line + 1);
                SetData(this.ri, this.cur);
                CellFocus.Y++;
                this.HeadedTable1.table.CellFocus = CellFocus;
            }
        }

        private void LineUp(int line)
        {
            Point CellFocus = this.HeadedTable1.table.CellFocus;
            GetData(this.ri);
            if (((line > 0) & (line < this.ri.Risiken.Length)))
            {
                this.ri.Swap(line, line - 1);
                SetData(this.ri, this.cur);
                CellFocus.Y--;
                this.HeadedTable1.table.CellFocus = CellFocus;
            }
        }

        public void SetData(Risikoinventar ri, INumberConvertible<double> cur)
        {
            this.ri = ri;
            this.cur = cur;
            var T = new FullTableMatrix(ri.Risiken.Length, new Type[] { typeof(string),typeof(DateTime), typeof(string), typeof(int), typeof(string), typeof(double), typeof(double), typeof(string), typeof(string), typeof(AttLinks) });
            T.Column[0].name = "Risikobezeichnung";
            T.Column[0].width = 300;
            T.Column[1].name = "Datum";
            T.Column[1].width = 100;
            T.Column[2].name = "Beschreibung";
            T.Column[2].width = 150;
            T.Column[3].name = "Relevanz";
            T.Column[3].width = 80;
            T.Column[4].name = "Szenario";
            T.Column[4].width = 150;
            T.Column[5].name = "Häufigkeit";
            T.Column[5].width = 100;
            T.Column[6].name = "Schadenshöhe";
            T.Column[6].width = 110;
            T.Column[7].name = "Jahresbereich";
            T.Column[7].width = 110;
            T.Column[8].name = "Bewältigungsmassnahme";
            T.Column[8].width = 110;
            T.Column[9].name = "Anlagen";
            T.Column[9].width = 110;

            // The drop-down shows "1" to "5" and stores the ints 1 to 5, which GetData turns back
            // into a relevanz.
            T.ColumnEditor[3] = new DropDownEditor(new string[] { "1", "2", "3", "4", "5" }, new object[] { 1, 2, 3, 4, 5 }, 0);
            T.ColumnEditor[9] = new Evdavik.Attachments.AttachmentEditor();

            foreach (Risiko R in ri.Risiken)
            {
                int rn = global::System.Array.IndexOf<Risiko>(ri.Risiken, R);
                T[rn, 0].Value = R.titel;
                // A default date with zero ticks is shown as today's date, and the next GetData
                // writes that date into the risk.
                if (R.erfassungsdatum.Ticks > 0)
                    T[rn, 1].Value = R.erfassungsdatum;
                else
                    T[rn, 1].Value = DateTime.Today;
                T[rn, 2].Value = R.Risikobeschreibung;
                T[rn, 3].Value = R.Relevanz.Value;
                T[rn, 3].align = ContentAlignment.MiddleRight;
                T[rn, 4].Value = R.schaeden[2].beschreibung;
                T[rn, 5].Value = R.schaeden[2].haeufigkeit;
                T[rn, 6].Value = R.schaeden[2].Damage.FixedValue;
                T[rn, 5].align = ContentAlignment.MiddleRight;
                T[rn, 5].FormatString = teldarel.common.currency.percentoneoptionaldigit;
                T[rn, 6].align = ContentAlignment.MiddleRight;
                T[rn, 6].FormatString = cur;
                // A missing range is shown as an empty string, which GetData treats as "leave
                // unchanged".
                if (R.ValidRange == null)
                    T[rn, 7].Value = string.Empty;
                else
                    T[rn, 7].Value = R.ValidRange.ToString();
                // Only the first attachment is shown, and the cell stays empty when there is none.
                if (R.attId != null && R.attId.items != null && R.attId.items.Length > 0)
                    T[rn, 9].Value = R.attId.items[0];
                // When there is no preventive measure, the cell is null; the next GetData then
                // creates a measure whose name is null.
                if (R.praeventiv.count == 0)
                    T[rn, 8].Value = null;
                else
                    T[rn, 8].Value = R.praeventiv[0].bezeichnung;
            }
            this.HeadedTable1.RowHeader.Visible = false;
            this.HeadedTable1.RowHeader.Width = 0;
            this.HeadedTable1.matrix = T;
            this.HeadedTable1.ColumnHeader.WordWrap = true;
            this.HeadedTable1.PerformLayout();
            // The row count may have changed, so the enabled buttons are recomputed for the
            // current focus.
            this.UpdateToolbar(this.HeadedTable1.table.CellFocus);
        }

        private void toolbar_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            // Dispatches on the button's Tag string; tags with no case are ignored.
            switch (((string)e.Button.Tag))
            {
                case "InsertAfter":
                    {
                        this.InsertBelow(this.HeadedTable1.table.CellFocus.Y);
                        break;
                    }
                case "InsertBefore":
                    {
                        this.InsertAbove(this.HeadedTable1.table.CellFocus.Y);
                        break;
                    }
                case "AddLine":
                    {
                        // Always appends after the last row, whatever row has the focus.
                        this.InsertBelow(this.HeadedTable1.matrix.Rows - 1);
                        break;
                    }
                case "DeleteLine":
                    {
                        this.DeleteLine(this.HeadedTable1.table.CellFocus.Y);
                        break;
                    }
                case "MoveUp":
                    {
                        this.LineUp(this.HeadedTable1.table.CellFocus.Y);
                        break;
                    }
                case "MoveDown":
                    {
                        this.LineDown(this.HeadedTable1.table.CellFocus.Y);
                        break;
                    }
            }
        }
        /// <summary>
        /// Example with 3 rows: focus 0 enables MoveDown but not MoveUp, focus 2 enables MoveUp but
        /// not MoveDown, and focus -1 disables every button. These ranges match the guards in
        /// LineUp and LineDown.
        /// </summary>
        private void UpdateToolbar(Point focus)
        {
            this.toolbar.DeleteLine.Enabled = (focus.Y >= 0) & (focus.Y < this.HeadedTable1.matrix.Rows);
            this.toolbar.InsertBefore.Enabled = (focus.Y >= 0) & (focus.Y < this.HeadedTable1.matrix.Rows);
            this.toolbar.InsertAfter.Enabled = (focus.Y >= 0) & (focus.Y < this.HeadedTable1.matrix.Rows);


            this.toolbar.MoveUp.Enabled = (focus.Y >= 1) & (focus.Y < this.HeadedTable1.matrix.Rows);
            this.toolbar.MoveDown.Enabled = (focus.Y >= 0) & (focus.Y < (this.HeadedTable1.matrix.Rows - 1));

        }
    }
}
