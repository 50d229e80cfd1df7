/*
 * Shows the workbooks open in a running Excel instance so the user can pick one, or open another
 * from a file. It then reads data from the chosen workbook. The constructor fills the tree from
 * exc.Workbooks, or shows a file dialog at once when none are open. OK copies the selected node's
 * text into Workbookname. Cell, ImportedTable and WorkSheets then look that name up in
 * exc.Workbooks, so they depend on a workbook having been chosen first.
 */
using System;
using Excel = Microsoft.Office.Interop.Excel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using COMEx = System.Runtime.InteropServices.COMException;

namespace Evdavik.ExcImport
{
	/// <summary>
	/// Zusammenfassung für SelectExcelWorkbook.
	/// </summary>
	public class SelectExcelWorkbook : Form
	{
		/// <summary>
		/// The Excel instance that all lookups go through.
		/// </summary>
		protected Excel.Application exc;
		/// <summary>
		/// Set by OK_Click from the selected node's text and used as the index into exc.Workbooks.
		/// </summary>
		public string Workbookname;
		public class ExcelNotFoundException : Exception
		{
			public ExcelNotFoundException() {}
		}
		/// <summary>
		/// Gets the instance from SelectExcelTable.GetExcel; a null result makes the other
		/// constructor throw ExcelNotFoundException.
		/// </summary>
		public SelectExcelWorkbook()
			: this(SelectExcelTable.GetExcel())
		{}
		public SelectExcelWorkbook(Excel.Application exc)
		{
			// Must run first, because ExcelRefresh and Open_Click below fill TreeView1.
			InitializeComponent();
			this.exc = exc;
			if (exc == null)
				throw new ExcelNotFoundException();
			if (exc.Workbooks == null)
				throw new ApplicationException("Excel.Workbooks nicht gefunden. Diese Excel-Version ist nicht kompatibel.");				

			// With no workbook open, the file dialog appears immediately, before the button
			// handlers below are attached.
			if (exc.Workbooks.Count > 0)
				ExcelRefresh();
			else
				Open_Click(null, null);
			// Replaces the designer's German texts with translated ones.
			ILocalizeString l = Services._CentralServices.Translator(Central.Instance);
			OK.Text = l["OK"];
			Cancel.Text = l["Cancel"];
			LOpenWorksheets.Text = l["OpenWorksheets"];
			RefreshButton.Text = l["Refresh"];
			Open.Text = l["OpenWorksheet"];
			Text = l["Caption"];
			Cancel.Click += new EventHandler(this.Cancel_Click);
			OK.Click += new EventHandler(this.OK_Click);
			Open.Click += new EventHandler(this.Open_Click);
			RefreshButton.Click += new EventHandler(this.Refresh_Click);
			Activate();
		}

		public void AddWorkbook(Excel.Workbook wkb)
		{
			// The node shows only the workbook name, which OK_Click later copies into
			// Workbookname.
			TreeNode node = new TreeNode(wkb.Name);
			TreeView1.Nodes.Add(node);
			node.Expand();
		}

		private void Cancel_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Returns the raw Value2 of one cell, using Excel's 1-based row and column. An unknown
		/// sheet is logged as an error and yields null instead of throwing.
		/// </summary>
		public object Cell(string WorkSheetName, int row, int column)
		{
			Excel.Worksheet ws;
			try {
				ws = exc.Workbooks[Workbookname].Sheets[WorkSheetName];
			}
			catch (Exception) {
				Services._CentralServices.Console(Central.Instance).Prompt(string.Format(Services._CentralServices.Translator(Central.Instance)["InvalidWorksheet"], WorkSheetName), ConsoleCategory.Error);
				ws = null;
			}
			if (ws == null)
				return null;			
			return ws.Cells[row, column].Value2;			
		}

		public void ExcelRefresh()
		{
			// Rebuilt from scratch so that workbooks closed in Excel disappear from the tree.
			TreeView1.Nodes.Clear();
			if (exc.Workbooks == null)
				throw new ApplicationException("Excel.Workbooks nicht gefunden. Diese Excel-Version ist nicht kompatibel.");

			foreach(Excel.Workbook wkb in exc.Workbooks.Cast<Excel.Workbook>()) {
				AddWorkbook(wkb);				
			}
			TreeView1.ExpandAll();
		}

		/// <summary>
		/// Copies a range into a zero-based array. For "B2:C4", rows is 3 and cols is 2, and
		/// dat[0,0] holds B2. An unknown sheet throws InvalidOperationException, while an invalid
		/// range text is only logged and yields null.
		/// </summary>
		public object[,] ImportedTable(string worksheetname, string rangetext)
		{
			Excel.Worksheet ws;
			try {
				ws = exc.Workbooks[Workbookname].Worksheets[worksheetname];
			}
			catch (Exception) {
				throw new InvalidOperationException(string.Format(Services._CentralServices.Translator(Central.Instance)["InvalidWorksheet"], worksheetname));
			}
			if (ws != null) {
				Excel.Range r;
				try {
					r = ws.Range[rangetext, System.Type.Missing];
				}
				catch (Exception) {
					Services._CentralServices.Console(Central.Instance).Prompt(string.Format(Services._CentralServices.Translator(Central.Instance)["InvalidRange"], rangetext), ConsoleCategory.Error);
					r = null;
				}
				if (r != null) {
					int rows = r.Rows.Count;
					int cols = r.Columns.Count;
					object[,] dat = new object[rows, cols];
					for (int i = 0; i < rows; i++) {
						for (int j = 0; j < cols; j++) {
							// Range.Cells is 1-based and relative to the range's top-left cell,
							// hence i + 1 and j + 1.
							dat[i, j] = r.Cells[i + 1, j + 1].Value2;
						}
					}
					return dat;
				}
			}
			return null;
		}
		private void OK_Click(object sender, EventArgs e)
		{
			// Without a selection the dialog stays open.
			if (TreeView1.SelectedNode == null)
				return;
			Workbookname = TreeView1.SelectedNode.Text;
			DialogResult = DialogResult.OK;
		}

		private void Open_Click(object sender, EventArgs e)
		{
			OpenFileDialog d = new OpenFileDialog();
			d.Filter = Services._CentralServices.Translator(Central.Instance)["FileFilter"];
			d.CheckFileExists = true;
			if (d.ShowDialog() == DialogResult.OK) {
				try {
					OpenFile(d.FileName);
				}
				catch (Exception) {
					// Any exception from OpenFile is reported on the console instead of being
					// propagated.
					Services._CentralServices.Console(Central.Instance).Prompt("MsgBox.FailedOpenExcel", ConsoleCategory.Error);
				}
			}
		}

		public void OpenFile(string file)
		{
			// An empty path is logged, and Excel is never touched.
			if (string.IsNullOrEmpty(file)) {
				Services._CentralServices.Console(Central.Instance).Prompt("ExcelImport.Error.NoFile", ConsoleCategory.Error);
				return;
			}
			if (exc == null)
				throw new ApplicationException("Excel nicht gefunden");
			if (exc.Workbooks == null)
				throw new ApplicationException("Excel.Workbooks nicht gefunden. Diese Excel-Version ist nicht kompatibel.");

			// The opened workbook is appended without clearing the nodes already listed.
			Excel.Workbook wkb = exc.Workbooks.Open(file);
			if (wkb != null)
				AddWorkbook(wkb);
		}

		private void Refresh_Click(object sender, EventArgs e)
		{
			ExcelRefresh();
		}

		/// <summary>
		/// Depends on Workbookname, so call it only after a workbook has been chosen.
		/// </summary>
		public Excel.Sheets WorkSheets()
		{
			return exc.Workbooks[Workbookname].Worksheets;
		}
		#region Vom Windows Form Designer generierter Code
		/// <summary>
		///  Erforderliche Designervariable.
		///  </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Holds one root node per open workbook.
		/// </summary>
		private System.Windows.Forms.TreeView TreeView1;
		
		private System.Windows.Forms.Button OK;
		private System.Windows.Forms.Button Cancel;
		private System.Windows.Forms.Button Open;
		private System.Windows.Forms.Button RefreshButton;
		private System.Windows.Forms.Label LOpenWorksheets;

		protected override void Dispose(bool disposing)
		{
			if( disposing ) {
				if(components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.TreeView1 = new System.Windows.Forms.TreeView();
			this.OK = new System.Windows.Forms.Button();
			this.Cancel = new System.Windows.Forms.Button();
			this.Open = new System.Windows.Forms.Button();
			this.RefreshButton = new System.Windows.Forms.Button();
			this.LOpenWorksheets = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// TreeView1
			// 
			this.TreeView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.TreeView1.FullRowSelect = true;
			this.TreeView1.HideSelection = false;
			this.TreeView1.Location = new System.Drawing.Point(6, 30);
			this.TreeView1.Name = "TreeView1";
			this.TreeView1.Size = new System.Drawing.Size(404, 216);
			this.TreeView1.TabIndex = 0;
			// 
			// OK
			// 
			this.OK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.OK.Location = new System.Drawing.Point(423, 10);
			this.OK.Name = "OK";
			this.OK.Size = new System.Drawing.Size(79, 23);
			this.OK.TabIndex = 1;
			this.OK.Text = "OK";
			// 
			// Cancel
			// 
			this.Cancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.Cancel.Location = new System.Drawing.Point(423, 44);
			this.Cancel.Name = "Cancel";
			this.Cancel.Size = new System.Drawing.Size(79, 23);
			this.Cancel.TabIndex = 2;
			this.Cancel.Text = "Abbrechen";
			// 
			// Open
			// 
			this.Open.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.Open.Location = new System.Drawing.Point(292, 4);
			this.Open.Name = "Open";
			this.Open.Size = new System.Drawing.Size(118, 23);
			this.Open.TabIndex = 3;
			this.Open.Text = "Arbeitsmappe öffnen";
			// 
			// RefreshButton
			// 
			this.RefreshButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.RefreshButton.Location = new System.Drawing.Point(178, 4);
			this.RefreshButton.Name = "RefreshButton";
			this.RefreshButton.Size = new System.Drawing.Size(78, 23);
			this.RefreshButton.TabIndex = 4;
			this.RefreshButton.Text = "Aktualisieren";
			// 
			// LOpenWorksheets
			// 
			this.LOpenWorksheets.Location = new System.Drawing.Point(8, 8);
			this.LOpenWorksheets.Name = "LOpenWorksheets";
			this.LOpenWorksheets.Size = new System.Drawing.Size(144, 16);
			this.LOpenWorksheets.TabIndex = 5;
			this.LOpenWorksheets.Text = "Geöffnete Arbeitsmappen";
			// 
			// SelectExcelWorkbook
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(510, 252);
			this.ControlBox = false;
			this.Controls.Add(this.LOpenWorksheets);
			this.Controls.Add(this.RefreshButton);
			this.Controls.Add(this.Open);
			this.Controls.Add(this.Cancel);
			this.Controls.Add(this.OK);
			this.Controls.Add(this.TreeView1);
			this.Name = "SelectExcelWorkbook";
			this.Text = "Excel Arbeitsmappe auswählen";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
