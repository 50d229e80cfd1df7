/*
 * Modal dialog that lets the user pick an Excel file, one of its worksheets and an append or
 * overwrite mode, and hands them back as ExcelImportSettings. The browse button opens the chosen
 * file read-only, fills the worksheet list from ExcelImporter.GetWorkSheets and only then shows
 * the path. OK stays disabled until IsOkEnabled sees a path, a worksheet and a mode, and callers
 * read ExcelImportSettings() after the dialog closes with OK.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Evdavik.ExcImport;

namespace InsuranceImport
{
    internal class SelectExcelFileDialog : Form
    {
        #region Constructor

        public SelectExcelFileDialog()
        {
            InitializeComponent();

            // Captions come from the translator by key and replace the German designer texts, so
            // this must run after InitializeComponent.
            Text = Central.Instance.Translator()["ImportVersicherungen.Select.Title"];
            Label_File.Text = Central.Instance.Translator()["ImportVersicherungen.Select.FileText"];
            Label_Worksheets.Text = Central.Instance.Translator()["ImportVersicherungen.Select.WorksheetsText"];
            Label_ImportMode.Text = Central.Instance.Translator()["ImportVersicherungen.Select.ModeText"];
            
            ListBox_Worksheets.DisplayMember = nameof(WorkSheet.Name);
            // Each mode entry pairs its translated caption, shown through DisplayMember Item1,
            // with the enum value that ExcelImportSettings reads from Item2.
            ComboBox_ImportMode.DataSource = new[]
            {
                Tuple.Create(Central.Instance.Translator()["Append"], ImportMode.Append),
                Tuple.Create(Central.Instance.Translator()["Overwrite"], ImportMode.Overwrite)
            };
            ComboBox_ImportMode.DisplayMember = nameof(Tuple<string, ImportMode>.Item1);
            // Index 0 makes Append the default, so the combo has a selection from the start.
            ComboBox_ImportMode.SelectedIndex = 0;

            // No file has been chosen yet, so the path is empty and OK starts disabled.
            Button_OK.Enabled = IsOkEnabled();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Neither control sets a ValueMember, so SelectedValue is the bound WorkSheet or tuple
        /// itself, which is why the casts work.
        /// </summary>
        public ExcelImportSettings ExcelImportSettings() => new ExcelImportSettings
        {
            FileName = TextBox_File.Text,
            WorkSheet = (WorkSheet)ListBox_Worksheets.SelectedValue,
            ImportMode = ((Tuple<string, ImportMode>)ComboBox_ImportMode.SelectedValue).Item2
        };

        #endregion

        #region Non Public Methods

        private bool IsOkEnabled()
        {
            // All three must be present; the browse handler re-evaluates this after each attempt.
            return !string.IsNullOrEmpty(TextBox_File.Text) && ListBox_Worksheets.SelectedValue != null && ComboBox_ImportMode.SelectedValue != null;
        }

        #endregion


        #region Fields

        internal Label Label_Worksheets;
        internal Button btnOpen;
        internal Button Cancel;
        internal Button Button_OK;
        internal Label Label_File;
        private TextBox TextBox_File;
        internal Label Label_ImportMode;
        internal ComboBox ComboBox_ImportMode;
        private ListBox ListBox_Worksheets;

        #endregion

        #region Events

        private void btnOpen_Click(object sender, EventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog
            {
                Filter = Central.Instance.Translator()["ImportVersicherungen.Select.FileFilter"],
                CheckFileExists = true,
            };

            if (ofd.ShowDialog() == DialogResult.OK)
            {
                // Prüfe, datei auf verfügbarkeit
                try
                {
                    // FileShare.ReadWrite lets the file be read even while another process has it
                    // open for writing.
                    using (FileStream stream = File.Open(ofd.FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    {
                        ListBox_Worksheets.DataSource = ExcelImporter.GetWorkSheets(stream);
                    }

                    // The path is set only after the worksheets loaded, so a failed open leaves
                    // the previous path and list as they were.
                    TextBox_File.Text = ofd.FileName;
                }
                catch (IOException)
                {
                    // Only IOException is caught; it is reported through the localized console and
                    // the dialog stays open.
                    Central.Instance.LocaleConsole().Prompt("ImportVersicherungen.Error2", ConsoleCategory.Error);
                }
            }

            // Runs whether the file dialog was cancelled, failed or succeeded.
            Button_OK.Enabled = IsOkEnabled();
        }

        private void OK_Click(object sender, EventArgs e)
        {
            // Setting DialogResult closes the modal form and returns OK to the caller.
            DialogResult = DialogResult.OK;
        }

        private void Cancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        #endregion


        #region Dispose

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;

        #endregion


        #region Designer

        private void InitializeComponent()
        {
            Label_Worksheets = new Label();
            btnOpen = new Button();
            Cancel = new Button();
            Button_OK = new Button();
            Label_File = new Label();
            TextBox_File = new TextBox();
            Label_ImportMode = new Label();
            ComboBox_ImportMode = new ComboBox();
            ListBox_Worksheets = new ListBox();
            SuspendLayout();
            // 
            // Label_Worksheets
            // 
            Label_Worksheets.AutoSize = true;
            Label_Worksheets.Location = new System.Drawing.Point(12, 57);
            Label_Worksheets.Name = "Label_Worksheets";
            Label_Worksheets.Size = new System.Drawing.Size(77, 13);
            Label_Worksheets.TabIndex = 14;
            Label_Worksheets.Text = "Arbeitsmappen";
            // 
            // btnOpen
            // 
            btnOpen.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnOpen.Location = new System.Drawing.Point(432, 32);
            btnOpen.Name = "btnOpen";
            btnOpen.Size = new System.Drawing.Size(27, 23);
            btnOpen.TabIndex = 12;
            btnOpen.Text = "...";
            btnOpen.Click += btnOpen_Click;
            // 
            // Cancel
            // 
            Cancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            Cancel.Location = new System.Drawing.Point(379, 246);
            Cancel.Name = "Cancel";
            Cancel.Size = new System.Drawing.Size(78, 23);
            Cancel.TabIndex = 11;
            Cancel.Text = "Abbrechen";
            Cancel.Click += Cancel_Click;
            // 
            // Button_OK
            // 
            Button_OK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            Button_OK.Location = new System.Drawing.Point(295, 246);
            Button_OK.Name = "Button_OK";
            Button_OK.Size = new System.Drawing.Size(78, 23);
            Button_OK.TabIndex = 10;
            Button_OK.Text = "OK";
            Button_OK.Click += OK_Click;
            // 
            // Label_File
            // 
            Label_File.AutoSize = true;
            Label_File.Location = new System.Drawing.Point(12, 15);
            Label_File.Name = "Label_File";
            Label_File.Size = new System.Drawing.Size(125, 13);
            Label_File.TabIndex = 14;
            Label_File.Text = "Ausgewählte Excel Datei";
            // 
            // TextBox_File
            // 
            TextBox_File.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            TextBox_File.Location = new System.Drawing.Point(12, 34);
            TextBox_File.Name = "TextBox_File";
            TextBox_File.ReadOnly = true;
            TextBox_File.Size = new System.Drawing.Size(414, 20);
            TextBox_File.TabIndex = 15;
            // 
            // Label_ImportMode
            // 
            Label_ImportMode.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            Label_ImportMode.AutoSize = true;
            Label_ImportMode.Location = new System.Drawing.Point(12, 218);
            Label_ImportMode.Name = "Label_ImportMode";
            Label_ImportMode.Size = new System.Drawing.Size(39, 13);
            Label_ImportMode.TabIndex = 17;
            Label_ImportMode.Text = "Modus";
            // 
            // ComboBox_ImportMode
            // 
            ComboBox_ImportMode.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            ComboBox_ImportMode.DropDownStyle = ComboBoxStyle.DropDownList;
            ComboBox_ImportMode.FormattingEnabled = true;
            ComboBox_ImportMode.Location = new System.Drawing.Point(162, 215);
            ComboBox_ImportMode.Name = "ComboBox_ImportMode";
            ComboBox_ImportMode.Size = new System.Drawing.Size(100, 21);
            ComboBox_ImportMode.TabIndex = 16;
            // 
            // ListBox_Worksheets
            // 
            ListBox_Worksheets.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            ListBox_Worksheets.FormattingEnabled = true;
            ListBox_Worksheets.Location = new System.Drawing.Point(12, 76);
            ListBox_Worksheets.Name = "ListBox_Worksheets";
            ListBox_Worksheets.Size = new System.Drawing.Size(445, 134);
            ListBox_Worksheets.TabIndex = 18;
            // 
            // SelectExcelFileDialog
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(471, 276);
            ControlBox = false;
            Controls.Add(ListBox_Worksheets);
            Controls.Add(Label_ImportMode);
            Controls.Add(ComboBox_ImportMode);
            Controls.Add(TextBox_File);
            Controls.Add(Label_File);
            Controls.Add(Label_Worksheets);
            Controls.Add(btnOpen);
            Controls.Add(Cancel);
            Controls.Add(Button_OK);
            Name = "SelectExcelFileDialog";
            Text = "Excel Tabellenblatt auswählen";
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion
    }
}
