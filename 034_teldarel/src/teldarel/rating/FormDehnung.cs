/*
 * Shows a 4×4 grid of float values from a RatingTuning for editing, and writes the edited values
 * back when the host form raises its apply event. The constructor copies tuning.offset into a
 * table matrix with the indices swapped, then lets culture handling label the rows and columns.
 * OnApply reverses the same copy. When tuning is null, no matrix is built and no apply handler is
 * attached.
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Services;

namespace teldarel.rating
{
    public class FormDehnung : UserControl, Evdavik.ICultureChanged
    {
        [AccessedThroughProperty("FileTable")]
        private HeadedTable _FileTable;

        private IContainer components;

        private RatingTuning tuning;

        public FormDehnung(IFormOptions form, RatingTuning tuning)
        {
            InitializeComponent();
            this.tuning = tuning;
            if (tuning != null)
            {
                form.ApplyClicked += OnApply;
                // Four rows and four columns of float cells, each column 100 wide.
                FullTableMatrix fullTableMatrix = new FullTableMatrix(4, 4, typeof(float));
                fullTableMatrix.Column[0].width = 100f;
                fullTableMatrix.Column[1].width = 100f;
                fullTableMatrix.Column[2].width = 100f;
                fullTableMatrix.Column[3].width = 100f;
                for (int i = 0; i <= 3; i++)
                {
                    for (int j = 0; j <= 3; j++)
                    {
                        // The indices are swapped: matrix row i, column j holds offset[j][i]. For
                        // example, offset[2][1] appears in row 1, column 2 (the third column), so
                        // each outer offset index becomes a column.
                        fullTableMatrix[i, j].Value = tuning.offset[j][i];
                        fullTableMatrix[i, j].align = ContentAlignment.TopRight;
                    }
                }
                FileTable.matrix = fullTableMatrix;
                // This must follow the matrix assignment above, because the naming writes into
                // FileTable.matrix.
                ResourceCulture.Handle(this); // names the matrix's rows and columns
                FileTable.RowHeader.Width = 120;
                FileTable.ColumnHeader.Height = 22;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            FileTable = new HeadedTable();
            SuspendLayout();
            FileTable.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            FileTable.Location = new Point(8, 3);
            FileTable.matrix = null;
            FileTable.Name = "FileTable";
            FileTable.Size = new Size(359, 154);
            FileTable.TabIndex = 0;
            FileTable.title = "";
            Controls.Add(FileTable);
            Name = "FormDehnung";
            Size = new Size(379, 160);
            ResumeLayout(false);
        }

        /// <summary>
        /// Reads every cell back with the same swapped indexing as the constructor, and does not
        /// consult bOK. The float cast relies on the cells holding float values, as the matrix was
        /// created with typeof(float).
        /// </summary>
        private void OnApply(bool bOK)
        {
            for (int i = 0; i <= 3; i++)
            {
                for (int j = 0; j <= 3; j++)
                {
                    tuning.offset[j][i] = (float)FileTable.matrix[i, j].Value;
                }
            }
        }

        void Evdavik.ICultureChanged.OnCultureChanged()
        {
            // Looks up display text by key through the central translator, giving the page a
            // title, the four columns their Rating labels and the four rows their Dehnung labels.
            ILocalizeString localizeString = _CentralServices.Translator(Evdavik.Central.Instance);
            Text = localizeString["Dehnung.Page"];
            BaseTableMatrix matrix = FileTable.matrix;
            matrix.Column[0].name = localizeString["Rating.Bankenrating"];
            matrix.Column[1].name = localizeString["Rating.Branchenrating"];
            matrix.Column[2].name = localizeString["Rating.Erfolgspotentiale"];
            matrix.Column[3].name = localizeString["Rating.Finanzrating"];
            matrix.Row[0].name = localizeString["Dehnung.OffsetVisuell"];
            matrix.Row[1].name = localizeString["Dehnung.DehnungVisuell"];
            matrix.Row[2].name = localizeString["Dehnung.OffsetCalc"];
            matrix.Row[3].name = localizeString["Dehnung.DehnungCalc"];
        }

        internal virtual HeadedTable FileTable
        {
            [DebuggerNonUserCode]
            get
            {
                return _FileTable;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode]
            set
            {
                _FileTable = value;
            }
        }
    }
}
