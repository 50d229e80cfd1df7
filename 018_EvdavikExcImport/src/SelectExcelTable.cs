/*
 * Lets the user pick a worksheet and a cell range from the workbooks open in a running or newly
 * started Excel instance, then reads that range into a two-dimensional array. The constructor
 * fills a tree with one node per workbook and one child node per worksheet, or shows a file dialog
 * when no workbook is open. OK_Click stores the selected sheet and its parent workbook in
 * Workbookname and Worksheetname. The ImportExcelData property then calls ImportedTable, which
 * uses those names and the Range text, so it gives a table only after OK has set them.
 * ImportedTable also records the range's top-left cell in ImportOffset.
 */
using System;
using Excel = Microsoft.Office.Interop.Excel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;

#pragma warning disable 169
namespace Evdavik.ExcImport
{
    public class SelectExcelTable : System.Windows.Forms.Form
    {
        private System.Windows.Forms.TreeView TreeView1;
        private System.Windows.Forms.Button OK;
        private System.Windows.Forms.Button Cancel;
        private System.Windows.Forms.Button Open;
        private System.Windows.Forms.Button RefreshButton;
        private System.Windows.Forms.Label LOpenWorksheets;
        private System.Windows.Forms.Label LCellRange;
        public System.Windows.Forms.TextBox Range;
        private System.Windows.Forms.Label LSample;
        private System.Windows.Forms.ComboBox ComboBox_ImportMode;
        private Label Label_ImportMode;
        private Label Label_ImportYear;
        private DateTimePicker DateTimePicker_ImportYear;

        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Attaches to Excel through GetExcel; if that returns null, the chained constructor throws
        /// ExcelNotFoundException.
        /// </summary>
        public SelectExcelTable()
            : this(GetExcel())
        {
        }

        public SelectExcelTable(Excel.Application exc)
        {
            InitializeComponent();
            this.exc = exc ?? throw new SelectExcelWorkbook.ExcelNotFoundException();
            if (exc.Workbooks == null) throw new ApplicationException("Excel.Workbooks nicht gefunden. Diese Excel-Version ist nicht kompatibel.");
            // With no workbook open, the file dialog is shown at once so the tree is not left
            // empty; otherwise the tree is filled from the open workbooks.
            if (exc.Workbooks.Count != 0) ExcelRefresh();
            else Open_Click(null, null);
            // OK stays disabled until a worksheet node, one with a parent, is selected, because
            // OK_Click reads that node's Parent.
            OK.Enabled = false;
            ILocalizeString t = _CentralServices.Translator(Central.Instance);
            OK.Text = t["OK"];
            Cancel.Text = t["Cancel"];
            LOpenWorksheets.Text = t["OpenWorksheets"];
            RefreshButton.Text = t["Refresh"];
            Open.Text = t["OpenWorksheet"];
            LCellRange.Text = t["CellRange"];
            LSample.Text = t["Sample"];
            this.Text = t["Caption"];
            ComboBox_ImportMode.Items.Add(t["Append"]);
            ComboBox_ImportMode.Items.Add(t["Overwrite"]);
            // Index 0 maps to Append and index 1 to Overwrite in ImportExcelData. The handler is
            // called by hand because it is attached only further down, so the date controls start
            // hidden for Append.
            ComboBox_ImportMode.SelectedIndex = 0;
            ComboBoxImportMode_SelectedIndexChanged(ComboBox_ImportMode, EventArgs.Empty);
            // The default cut-off date is 31 December of the current year.
            DateTimePicker_ImportYear.Value = new DateTime(DateTime.Now.Year, 12, 31);

            // Handlers are attached after the setup above, so the programmatic combo selection and
            // the initial tree filling do not trigger them.
            Cancel.Click += Cancel_Click;
            ComboBox_ImportMode.SelectedIndexChanged += ComboBoxImportMode_SelectedIndexChanged;
            OK.Click += OK_Click;
            Open.Click += Open_Click;
            RefreshButton.Click += Refresh_Click;
            TreeView1.AfterSelect += TreeView1_AfterSelect;
            Activate();
        }

        /// <summary>
        /// Builds the import result from the current form state. Each read calls ImportedTable
        /// again, so Excel is read every time and the table may be null. A combo index other than 0
        /// or 1 throws InvalidEnumArgumentException.
        /// </summary>
        public ImportExcelData ImportExcelData
        {
            get
            {
                ImportMode importMode;
                switch (ComboBox_ImportMode.SelectedIndex)
                {
                    case 0:
                        {
                            importMode = ImportMode.Append;
                            break;
                        }
                    case 1:
                        {
                            importMode = ImportMode.Overwrite;
                            break;
                        }
                    default:
                        {
                            throw new InvalidEnumArgumentException();
                        }
                }

                // ImportDate is null for Append and the picker value for Overwrite.
                var importExcelData = new ImportExcelData
                {
                    ImportedTable = ImportedTable(),           
                    ImportMode = importMode,

                    ImportDate = importMode == ImportMode.Append
                        ? new DateTime?()
                        : DateTimePicker_ImportYear.Value,
                };
                return importExcelData;
            }
        }

        /// <summary>
        /// Top-left cell of the last imported range as (column, row), using Excel's 1-based
        /// numbers; for example, B2:C70 gives (2, 2).
        /// </summary>
        public Point ImportOffset { get; set; }

        protected Excel.Application exc;

        public string Workbookname { get; set; }

        public string Worksheetname { get; set; }

        /// <summary>
        /// Adds one tree node for the workbook and one child node per worksheet. OK_Click and
        /// TreeView1_AfterSelect rely on this two-level depth.
        /// </summary>
        public void AddWorkbook(Excel.Workbook wkb)
        {
            var wkbnode = new TreeNode(wkb.Name);
            TreeView1.Nodes.Add(wkbnode);
            foreach (Excel.Worksheet wks in wkb.Worksheets.Cast<Excel.Worksheet>())
                wkbnode.Nodes.Add(wks.Name);
            wkbnode.Expand();
        }

        private void Cancel_Click(object sender, EventArgs e) => DialogResult = DialogResult.Cancel;

        private void ComboBoxImportMode_SelectedIndexChanged(object sender, EventArgs args)
        {
            var selectTimePoint = ComboBox_ImportMode.SelectedIndex == 1;
            DateTimePicker_ImportYear.Visible = selectTimePoint;
            Label_ImportYear.Visible = selectTimePoint;
        }

        [DllImport("user32", EntryPoint = "FindWindowA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern long FindWindow(ref string lpClassName, long lpWindowName);

        [DllImport("user32", EntryPoint = "SendMessageA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern long SendMessage(long hWnd, long wMsg, long wParam, long lParam);

        [DllImport("user32", EntryPoint = "FindWindowA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern IntPtr FindWindowNative(string lpClassName, IntPtr lpWindowName);

        [DllImport("user32", EntryPoint = "SendMessageA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern IntPtr SendMessageNative(IntPtr hWnd, uint wMsg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// Looks up a top-level window whose class name is windowname and, if one is found, sends
        /// it message 1042 with zero parameters before GetExcel tries to attach.
        /// </summary>
        public static void DetectExcel()
        {
            string windowname = "XLMAIN";
            IntPtr win = FindWindowNative(windowname, IntPtr.Zero);
            if (win != IntPtr.Zero)
            {
                SendMessageNative(win, 1042, IntPtr.Zero, IntPtr.Zero);
            }
        }

        /// <summary>
        /// Rebuilds the tree from scratch so closed workbooks disappear. Throws if the Workbooks
        /// collection is unavailable.
        /// </summary>
        public void ExcelRefresh()
        {
            TreeView1.Nodes.Clear();
            if (exc.Workbooks == null) throw new ApplicationException("Excel.Workbooks nicht gefunden. Diese Excel-Version ist nicht kompatibel.");
            foreach (Excel.Workbook wkb in exc.Workbooks.Cast<Excel.Workbook>())
                AddWorkbook(wkb);
            TreeView1.ExpandAll();
        }

        /// <summary>
        /// First tries to attach to a running Excel through GetObject. On any failure it creates a
        /// new Application, and it returns null if that fails too.
        /// </summary>
        public static Excel.Application GetExcel()
        {
            Excel.Application ex = null;
            bool fehler_aufgetreten = false;
            try
            {
                DetectExcel();
                ex = (Excel.Application)Microsoft.VisualBasic.Interaction.GetObject(null, "Excel.Application");
                fehler_aufgetreten = false;
            }
            catch
            {
                fehler_aufgetreten = true;
            }

            if (fehler_aufgetreten)
            {
                try
                {
                    ex = new Excel.Application(); // no COM here: the stand-in class with ProgId "Excel.Application" (was Interaction.CreateObject)
                }
                catch
                {
                    return null;
                }
            }
            return ex;
        }

        /// <summary>
        /// Reads the range typed in the Range text box from the stored workbook and worksheet. An
        /// unknown sheet or an invalid range is reported to the console and yields null instead of
        /// throwing.
        /// </summary>
        public object[,] ImportedTable()
        {
            Excel.Worksheet ws;
            try
            {
                var wk = exc.Workbooks[Workbookname];
                ws = (Excel.Worksheet)wk.Worksheets[Worksheetname];
            }
            catch (Exception)
            {
                _CentralServices.Console(Central.Instance).Prompt(string.Format(
                    _CentralServices.Translator(Central.Instance)["InvalidWorksheet"],
                    Worksheetname
                ), ConsoleCategory.Exc);
                ws = null;
            }

            if (ws == null) return null;

            Excel.Range r;
            try           // Zellbereich bestimmen
            {
                r = ws.Range[Range.Text];
            }
            catch (Exception)
            {
                _CentralServices.Console(Central.Instance).Prompt(string.Format(
                    _CentralServices.Translator(Central.Instance)["InvalidRange"], 
                    Range.Text
                ), ConsoleCategory.Exc);
                r = null;
            }

            if (r == null) return null;
            ImportOffset = new Point(r.Column, r.Row);

            // Cells are copied one by one from Excel's 1-based indices into a 0-based array. For
            // example, B2:C70 gives a 69 x 2 array whose [0,0] holds B2.
            var row = r.Rows.Count;
            var col = r.Columns.Count;

            var result = new object[row, col];

            for (int i = 0; i < row; i++)
                for (int j = 0; j < col; j++)
                    result[i, j] = r.Cells[i + 1, j + 1].Value2;

            return result;
        }

        private void OK_Click(object sender, EventArgs e)
        {
            // Relies on OK being enabled only for worksheet nodes, so SelectedNode and its Parent
            // are non-null here.
            var selectedworksheet = TreeView1.SelectedNode;
            Worksheetname = selectedworksheet.Text;
            Workbookname = selectedworksheet.Parent.Text;

            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Also called with null arguments from the constructor when no workbook is open. A
        /// cancelled dialog leaves the tree unchanged, and any error while opening is shown as a
        /// console prompt.
        /// </summary>
        private void Open_Click(object sender, EventArgs e)
        {
            var opend1 = new OpenFileDialog();
            var t = _CentralServices.Translator(Central.Instance);
            opend1.Filter = t["FileFilter"];
            opend1.CheckFileExists = true;

            if (opend1.ShowDialog() != DialogResult.OK)
                return;

            try
            {
                OpenFile(opend1.FileName);
            }
            catch (Exception)
            {
                Central.Instance.Get<IConsole>(Sole.LocaleConsole).Prompt("MsgBox.FailedOpenExcel", ConsoleCategory.Exc);
            }
        }

        /// <summary>
        /// A null or empty path prompts and returns. Otherwise the file is opened in the attached
        /// Excel and added to the tree without rebuilding the other nodes.
        /// </summary>
        public void OpenFile(string file)
        {
            if (string.IsNullOrEmpty(file))
            {
                Central.Instance.Get<IConsole>(Sole.LocaleConsole).Prompt("MsgBox.NoFile", ConsoleCategory.Exc);
                return;
            }

            var t = _CentralServices.Translator(Central.Instance);
            if (exc == null) throw new ApplicationException(t["AppExc.ExcelNotFound"]);
            if (exc.Workbooks == null) throw new ApplicationException("Excel.Workbooks " + t["AppExc.ExcelWorkbookNotFound"]);

            var wkb = exc.Workbooks.Open(file);

            if (wkb != null) AddWorkbook(wkb);
        }

        private void Refresh_Click(object sender, EventArgs e)
        {
            ExcelRefresh();
        }

        private void TreeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            OK.Enabled = e.Node.Parent != null; // Workbookname und Worksheetname ist sonst null, da erst Range eingegeben wird und dort OK-Button angeklickt wird
        }

        /// <summary>
        /// Die verwendeten Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            TreeView1 = new System.Windows.Forms.TreeView();
            OK = new System.Windows.Forms.Button();
            Cancel = new System.Windows.Forms.Button();
            Open = new System.Windows.Forms.Button();
            RefreshButton = new System.Windows.Forms.Button();
            LOpenWorksheets = new System.Windows.Forms.Label();
            LCellRange = new System.Windows.Forms.Label();
            Range = new System.Windows.Forms.TextBox();
            LSample = new System.Windows.Forms.Label();
            ComboBox_ImportMode = new System.Windows.Forms.ComboBox();
            Label_ImportMode = new System.Windows.Forms.Label();
            Label_ImportYear = new System.Windows.Forms.Label();
            DateTimePicker_ImportYear = new System.Windows.Forms.DateTimePicker();
            SuspendLayout();
            // 
            // TreeView1
            // 
            TreeView1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom
                                                                     | System.Windows.Forms.AnchorStyles.Left
                                                                     | System.Windows.Forms.AnchorStyles.Right;
            TreeView1.FullRowSelect = true;
            TreeView1.HideSelection = false;
            TreeView1.Location = new System.Drawing.Point(6, 30);
            TreeView1.Name = "TreeView1";
            TreeView1.Size = new System.Drawing.Size(434, 168);
            TreeView1.TabIndex = 0;
            // 
            // OK
            // 
            OK.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            OK.Location = new System.Drawing.Point(453, 10);
            OK.Name = "OK";
            OK.Size = new System.Drawing.Size(78, 23);
            OK.TabIndex = 1;
            OK.Text = "OK";
            // 
            // Cancel
            // 
            Cancel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            Cancel.Location = new System.Drawing.Point(453, 44);
            Cancel.Name = "Cancel";
            Cancel.Size = new System.Drawing.Size(78, 23);
            Cancel.TabIndex = 2;
            Cancel.Text = "Abbrechen";
            // 
            // Open
            // 
            Open.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            Open.Location = new System.Drawing.Point(321, 4);
            Open.Name = "Open";
            Open.Size = new System.Drawing.Size(119, 23);
            Open.TabIndex = 3;
            Open.Text = "Arbeitsmappe öffnen";
            // 
            // RefreshButton
            // 
            RefreshButton.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            RefreshButton.Location = new System.Drawing.Point(208, 4);
            RefreshButton.Name = "RefreshButton";
            RefreshButton.Size = new System.Drawing.Size(78, 23);
            RefreshButton.TabIndex = 4;
            RefreshButton.Text = "Aktualisieren";
            // 
            // LOpenWorksheets
            // 
            LOpenWorksheets.Location = new System.Drawing.Point(8, 8);
            LOpenWorksheets.Name = "LOpenWorksheets";
            LOpenWorksheets.Size = new System.Drawing.Size(144, 16);
            LOpenWorksheets.TabIndex = 5;
            LOpenWorksheets.Text = "Geöffnete Arbeitsmappen";
            // 
            // LCellRange
            // 
            LCellRange.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            LCellRange.Location = new System.Drawing.Point(10, 210);
            LCellRange.Name = "LCellRange";
            LCellRange.Size = new System.Drawing.Size(72, 16);
            LCellRange.TabIndex = 6;
            LCellRange.Text = "Zellbereich";
            // 
            // Range
            // 
            Range.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Range.Location = new System.Drawing.Point(90, 206);
            Range.Name = "Range";
            Range.Size = new System.Drawing.Size(100, 20);
            Range.TabIndex = 7;
            // 
            // LSample
            // 
            LSample.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            LSample.Location = new System.Drawing.Point(212, 209);
            LSample.Name = "LSample";
            LSample.Size = new System.Drawing.Size(134, 16);
            LSample.TabIndex = 8;
            LSample.Text = "Beispiel: B2:C70";
            // 
            // ComboBox_ImportMode
            // 
            ComboBox_ImportMode.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            ComboBox_ImportMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            ComboBox_ImportMode.FormattingEnabled = true;
            ComboBox_ImportMode.Location = new System.Drawing.Point(90, 234);
            ComboBox_ImportMode.Name = "ComboBox_ImportMode";
            ComboBox_ImportMode.Size = new System.Drawing.Size(100, 21);
            ComboBox_ImportMode.TabIndex = 9;
            // 
            // Label_ImportMode
            // 
            Label_ImportMode.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label_ImportMode.AutoSize = true;
            Label_ImportMode.Location = new System.Drawing.Point(10, 237);
            Label_ImportMode.Name = "Label_ImportMode";
            Label_ImportMode.Size = new System.Drawing.Size(39, 13);
            Label_ImportMode.TabIndex = 11;
            Label_ImportMode.Text = "Modus";
            // 
            // Label_ImportYear
            // 
            Label_ImportYear.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label_ImportYear.AutoSize = true;
            Label_ImportYear.Location = new System.Drawing.Point(212, 237);
            Label_ImportYear.Name = "Label_ImportYear";
            Label_ImportYear.Size = new System.Drawing.Size(49, 13);
            Label_ImportYear.TabIndex = 12;
            Label_ImportYear.Text = "Stichtag:";
            // 
            // DateTimePicker_ImportYear
            // 
            DateTimePicker_ImportYear.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            DateTimePicker_ImportYear.Location = new System.Drawing.Point(258, 234);
            DateTimePicker_ImportYear.Name = "DateTimePicker_ImportYear";
            DateTimePicker_ImportYear.Size = new System.Drawing.Size(195, 20);
            DateTimePicker_ImportYear.TabIndex = 13;
            // 
            // SelectExcelTable
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(540, 267);
            this.ControlBox = false;
            this.Controls.Add(DateTimePicker_ImportYear);
            this.Controls.Add(Label_ImportYear);
            this.Controls.Add(Label_ImportMode);
            this.Controls.Add(ComboBox_ImportMode);
            this.Controls.Add(LSample);
            this.Controls.Add(Range);
            this.Controls.Add(LCellRange);
            this.Controls.Add(LOpenWorksheets);
            this.Controls.Add(RefreshButton);
            this.Controls.Add(Open);
            this.Controls.Add(Cancel);
            this.Controls.Add(OK);
            this.Controls.Add(TreeView1);
            this.Name = "SelectExcelTable";
            this.Text = "Excel Tabellenblatt auswählen";
            ResumeLayout(false);
            PerformLayout();
        }
        #endregion
    }

}
#pragma warning restore 169
