/*
 * Shows a hierarchical survey as a tree-shaped grid in which each row has one radio-style column
 * per choice, plus editable significance and comment columns and hidden weight, result and ID
 * columns. SetData must hand over the definition and root folder before the control loads. OnLoad
 * then builds the columns from the definition and fills the rows depth-first through AddSurvey.
 * SetAnswer copies a SurveyAnswers collection into the rows and keeps it, and from then on clicks,
 * significance choices and comments are written back into that same collection. Each answer change
 * recomputes weights and the result columns, and rows are always located by their hidden qid cell.
 */
using Evdavik.TGV;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.Survey
{
    public class SurveyControl : UserControl
    {
        /// <summary>
        /// Definition and root folder given to SetData; OnLoad throws if either is still null when
        /// the control loads.
        /// </summary>
        SurveyDefinition m_def;
        SurveyFolder m_root;
        /// <summary>
        /// Written only as the fid of the top row built in OnLoad.
        /// </summary>
        string m_parent;
        /// <summary>
        /// DataGridView-radio-spalte (0-basierend)
        /// </summary>
        int min_radio = 0;
        /// <summary>
        /// DataGridView-radio-spalte (0-basierend)
        /// </summary>
        int max_radio = 0;
        /// <summary>
        /// Bedeutung-spalte (0-basierend)
        /// </summary>
        int m_significance;
        /// <summary>
        /// Kommentar-spalte (0-basierend)
        /// </summary>
        int m_comment;
        /// <summary>
        /// Sammlung
        /// </summary>
        SurveyAnswers m_answers = null;

        private IContainer components = null;
        /// <summary>
        /// The grid that holds every column and row; SetData also hands it the definition.
        /// </summary>
        private TGV treeGridView1;
        
        public SurveyControl()
        {
            InitializeComponent();

            // With a DataError handler attached, the grid does not show its default error dialog
            // when a cell value can't be shown or parsed, such as a combo value missing from its
            // list, and the empty handler ignores the error.
            treeGridView1.DataError += treeGridView1_DataError;
        }


        private void treeGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        /// <summary>
        /// Initialisieren die grid-objekte.
        /// </summary>
        public void SetData(SurveyDefinition def, SurveyFolder root, string parent)
        {
            // Only stores references, because the grid is built later in OnLoad, so this must run
            // before the control is first shown.
            m_def = def;
            m_root = root;
            treeGridView1.m_def = def;
            m_parent = parent;

        }


        /// <summary>
        /// Erstellen die rekursive TreeGrid-struktur.
        /// </summary>
        protected void AddSurvey(TreeGridView tgv, SurveyFolder survey, int deep)
        {

            // Each folder row is followed at once by its own subtree through the recursive call,
            // so a parent's rows always come before its descendants, and the questions of this
            // folder come after all of its subfolders.
            if (survey.folders != null)
            {
                foreach (var folder in survey.folders)
                {
                    int di = tgv.Rows.Add();
                    var row = tgv.Rows[di];

                    row.Cells[tgv.GroupLevelColumn].Value = deep;
                    row.Cells["name"].Value = folder.label;
                    row.Cells["title"].Value = folder.label;
                    row.Cells["weight"].Value = folder.weight;
                    row.Cells["qid"].Value = folder.id;
                    // fid is the id of the containing folder; UpdateWeight and SetAnswer use it as
                    // the parent id when recomputing weights.
                    row.Cells["fid"].Value = survey.id;

                    // Initialisieren radio-felder
                    for (int i = 0; i < m_def.choices.Length; i++)
                    {
                        // Only folder rows get false here; question rows leave these cells null,
                        // which the painter draws as an unchecked radio.
                        row.Cells["X" + i.ToString()].Value = false;
                    }

                    AddSurvey(tgv, folder, deep + 1);
                }
            }
            if (survey.questions != null)
            {
                foreach (var question in survey.questions)
                {
                    int di = tgv.Rows.Add();
                    var row = tgv.Rows[di];

                    row.Cells[tgv.GroupLevelColumn].Value = deep;
                    row.Cells["title"].Value = question.label;
                    row.Cells["qid"].Value = question.id;
                    row.Cells["fid"].Value = survey.id;
                }
            }
            // Runs after all child rows of this folder exist, since UpdateWeight finds them
            // through FindRow; m_answers is whatever SetAnswer last stored, or null.
            UpdateWeight(survey.id);
        }


        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // In the designer no definition is set, so building the grid is skipped.
            if (DesignMode)
            {
                return;
            }

            if (m_def == null || m_root == null)
            {
                throw new ArgumentNullException();
            }

            // Titel-spalten 
            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
            {
                Name = "name",
                HeaderText = "Text",
                Frozen = true,
                ReadOnly = true,
                Visible = false,
                Width = 200,
                SortMode = DataGridViewColumnSortMode.NotSortable
            });
            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
            {
                Name = "title",
                HeaderText = "Frage",
                Frozen = true,
                ReadOnly = true,
                Visible = true,
                Width = 200,
                SortMode = DataGridViewColumnSortMode.NotSortable
            });
            // min_radio is the column count at this point, so choice i lands at index min_radio +
            // i, the mapping SetAnswer and the click handler rely on.
            min_radio = treeGridView1.Columns.Count;
            for (int i = 0; i < m_def.choices.Length; i++)
            {
                int di = treeGridView1.Columns.Add(new DataGridViewCheckBoxColumn()
                {
                    Name = "X" + i.ToString(),
                    HeaderText = m_def.choices[i].text,

                    Width = 30,
                    Frozen = true,
                    ReadOnly = true,
                    Visible = true,
                    SortMode = DataGridViewColumnSortMode.NotSortable,
                });
                // The choice's color string is looked up as a color name and tints the whole
                // column.
                if (!string.IsNullOrEmpty(m_def.choices[i].color))
                {
                    Color c = Color.FromName(m_def.choices[i].color);
                    treeGridView1.Columns[di].DefaultCellStyle.BackColor = c;
                }
            }
            // Inclusive upper bound; with no choices it is min_radio − 1, and every loop over the
            // range then runs zero times.
            max_radio = treeGridView1.Columns.Count - 1;
            DataGridViewComboBoxColumn cb = new DataGridViewComboBoxColumn()
            {
                Name = "significance",
                HeaderText = "Bedeutung",
                Width = 100,
                Frozen = true,
                ReadOnly = false,
                Visible = true,
                SortMode = DataGridViewColumnSortMode.NotSortable
            };
            // Mono's combo cells ignore ValueMember and DisplayMember: there the column takes cells that map them. Their
            // editing control asks for the form's binding context, which Mono creates on first use and hands down to the
            // grid, whose rebinding ends the edit: under Mono the grid has one of its own.
            if (Type.GetType("Mono.Runtime") != null)
            {
                cb.CellTemplate = new Evdavik.BaseCtrl.MonoComboCell();
                treeGridView1.BindingContext = new BindingContext();
            }
            // The combo lists the definition's significances, showing each one's label and storing
            // its value in the cell; CellValueChanged later casts that stored value to double.
            cb.DisplayMember = "label";
            cb.ValueMember = "value";
            cb.DataSource = m_def.significances;
            treeGridView1.Columns.Add(cb);
            // Read after Add, because a column's Index is only assigned once it belongs to the
            // grid.
            m_significance = cb.Index;

            // Weight-spalte, unsichtbar
            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
            {
                Name = "weight",
                HeaderText = "Gewicht",
                Frozen = true,
                ReadOnly = true,
                Visible = false,
                Width = 100,
                SortMode = DataGridViewColumnSortMode.NotSortable
            });
            // Weights are fractions: 0.125 shows as 12.5%, 1/3 as 33.3%.
            treeGridView1.Columns["weight"].DefaultCellStyle.Format = "0.#%";
            treeGridView1.Columns["weight"].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;

            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
            {
                Name = "comment",
                HeaderText = "Kommentar",
                Frozen = true,
                ReadOnly = false,
                Visible = true,
                Width = 200,
                SortMode = DataGridViewColumnSortMode.NotSortable,
            });
            m_comment = treeGridView1.Columns["comment"].Index;



            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
            {
                Name = "result",
                HeaderText = "Result",
                Frozen = true,
                ReadOnly = true,
                Visible = false,
                Width = 100,
                SortMode = DataGridViewColumnSortMode.NotSortable
            });

            // One hidden column per scale, named result0, result1 and so on, each receiving that
            // scale's rating of the numeric result.
            for (int i = 0; i < m_def.scales.Length; i++)
            {
                treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
                {
                    Name = "result" + i.ToString(),
                    HeaderText = m_def.scales[i].name,
                    Frozen = true,
                    ReadOnly = true,
                    Visible = false,
                    Width = 100,
                    SortMode = DataGridViewColumnSortMode.NotSortable
                });
            }
            // Shows up to fifteen decimals without trailing zeros.
            treeGridView1.Columns["result"].DefaultCellStyle.Format = "0.###############";
            treeGridView1.Columns["result"].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;

            // ID felder, unsichtbar
            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
            {
                Name = "qid",
                HeaderText = "ID",
                Frozen = true,
                ReadOnly = true,
                Visible = false,
                Width = 100,
                SortMode = DataGridViewColumnSortMode.NotSortable
            });
            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn()
            {
                Name = "fid",
                HeaderText = "ID",
                Frozen = true,
                ReadOnly = true,
                Visible = false,
                Width = 100,
                SortMode = DataGridViewColumnSortMode.NotSortable
            });

            // Rekursive Inhaltsgenerierung

            treeGridView1.GroupTitleColumn = "name";
            treeGridView1.InitializeGroups(false);

            treeGridView1.RowHeadersWidth = 60;
            treeGridView1.ColumnHeadersHeight = 100;

            
            // The root folder gets its own top row at level 0 with fid m_parent, and its children
            // start at level 1.
            int ind = treeGridView1.Rows.Add();
            var toprow = treeGridView1.Rows[ind];
            
            toprow.Cells[treeGridView1.GroupLevelColumn].Value = 0;
            toprow.Cells["name"].Value = m_root.label;
            toprow.Cells["title"].Value = m_root.label;
            toprow.Cells["weight"].Value = m_root.weight;
            toprow.Cells["qid"].Value = m_root.id;
            toprow.Cells["fid"].Value = m_parent;

            // Initialisieren radio-felder
            for (int i = 0; i < m_def.choices.Length; i++)
            {
                toprow.Cells["X" + i.ToString()].Value = false;
            }

            AddSurvey(treeGridView1, m_root, 1);
        }

        private void treeGridView1_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            // Header cells of columns 2 to 1 + choice count, the indexes the choice columns take
            // when name and title come first, are painted with vertical text.
            if (e.RowIndex == -1 && e.ColumnIndex > 1 && e.ColumnIndex <= 1 + m_def.choices.Length)
            {
                // Draw the header cell without the sorting glyph:
                e.PaintBackground(e.ClipBounds, e.State.HasFlag(DataGridViewElementStates.Selected));
                var state = e.Graphics.Save();

                // After moving the origin to the cell's top-left corner and turning by −90°, the
                // point (−Height + 4, 0) maps to the cell's left edge 4 pixels above its bottom,
                // and the text runs upward from there.
                e.Graphics.TranslateTransform(e.CellBounds.Left, e.CellBounds.Top);
                e.Graphics.RotateTransform(-90);
                
                e.Graphics.DrawString(e.Value.ToString(), 
                    e.CellStyle.Font, Brushes.Black, 
                    new PointF(-e.CellBounds.Height + 4, 0));
                
                // Restoring the saved state keeps the rotation from affecting later painting.
                e.Graphics.Restore(state);

                // Handled stops the grid from painting its default header over the rotated text.
                e.Handled = true;
                return;
            }

            string id;
            if (IsRadioCell(e.RowIndex, e.ColumnIndex, out id))
            {
                e.PaintBackground(e.ClipBounds, e.State.HasFlag(DataGridViewElementStates.Selected));

                Rectangle rc = e.CellBounds;
                // Shrinks the rectangle by 3 pixels on each side, so a 30 by 22 cell draws a 24 by
                // 16 radio.
                rc.Inflate(-3, -3);

                var val = treeGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                // A null value, as on question rows before any answer, is drawn unchecked.
                ControlPaint.DrawRadioButton(e.Graphics, rc, (val != null && (bool)val) ? ButtonState.Checked : ButtonState.Normal);
                e.Handled = true;
            }
        }


        public void SetAnswer(SurveyAnswers answers)
        {
            // Cleared first so that the CellValueChanged events raised by writing significance and
            // comment below find m_answers null and don't write these values back into either
            // collection.
            m_answers = null;
            foreach (DataGridViewRow row in treeGridView1.Rows)
            {
                if (row.Cells["qid"].Value != null)
                {
                    SurveyAnswer ans;
                    // Rows are matched to answers by qid; answers without a row are ignored.
                    if (answers.answers.TryGetValue(row.Cells["qid"].Value.ToString(), out ans))
                    {
                        // A negative index leaves the radio cells as they were, while significance
                        // and comment are still copied.
                        int index = m_def.ChoiceToIndex(ans.value);
                        if (index >= 0)
                        { 
                            for (int i = min_radio; i <= max_radio; i++)
                            {
                                // For example, index 1 with min_radio 2 checks column 3 and clears
                                // all others.
                                row.Cells[i].Value = (i == min_radio + index);
                            }
                        }
                        row.Cells[m_significance].Value = ans.significance;
                        row.Cells[m_comment].Value = ans.comment;
                    }
                    else
                    {
                        // Rows without an answer are cleared so that values from a previous
                        // collection don't remain.
                        for (int i = min_radio; i <= max_radio; i++)
                        {
                            row.Cells[i].Value = false;
                        }
                        row.Cells[m_significance].Value = null;
                        row.Cells[m_comment].Value = string.Empty;
                    }
                }
            }
            // From here on, edits in the grid write into this collection.
            m_answers = answers;
            foreach (DataGridViewRow row in treeGridView1.Rows)
            {
                // Each row's fid names its parent, so every folder that has a row below it gets
                // its children's weights recomputed with the new answers.
                UpdateWeight((string)row.Cells["fid"].Value);
            }
            UpdateAllResults();
        }

        protected bool IsRadioCell(int RowIndex, int ColumnIndex, out string id)
        {
            // The header row (−1) and columns outside min_radio..max_radio are excluded; id is
            // null whenever false is returned.
            if (ColumnIndex >= min_radio && ColumnIndex <= max_radio && RowIndex >= 0)
            {
                var row = treeGridView1.Rows[RowIndex];
                if (row.Cells["qid"].Value != null)
                {
                    id = row.Cells["qid"].Value.ToString();
                    return true;
                }
            }
            id = null;
            return false;
        }



        private void treeGridView1_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {

            string id;
            if (IsRadioCell(e.RowIndex, e.ColumnIndex, out id))
            {
                var row = treeGridView1.Rows[e.RowIndex];

                // Makes the choices exclusive within the row, leaving only the clicked column
                // checked; before SetAnswer this changes only the grid and nothing is stored.
                for (int i = min_radio; i <= max_radio; i++)
                {
                    row.Cells[i].Value = (i == e.ColumnIndex);
                }

                if (m_answers != null)
                {
                    // The column's offset from min_radio is the choice index: column 4 with
                    // min_radio 2 gives choice index 2.
                    var value = m_def.IndexToChoice(e.ColumnIndex - min_radio);
                    SurveyAnswer ans;
                    if (m_answers.answers.TryGetValue(id, out ans))
                    {
                        ans.value = value;
                    }
                    else
                    {
                        // A new answer for this qid carries only the value; significance and
                        // comment keep their defaults.
                        m_answers.answers.Add(id, new SurveyAnswer { id = id, value = value });
                    }
                    // Only results are recomputed after a choice, not weights.
                    UpdateAllResults();
                }
            }
        }



        private void treeGridView1_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Values written by SetAnswer also arrive here, but they are not stored, because
            // m_answers is null during that loop.
            if (e.RowIndex >= 0 && e.ColumnIndex == m_significance)
            {
                var val = treeGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                if (val != null && m_answers != null)
                {
                    string id = (string)treeGridView1.Rows[e.RowIndex].Cells["qid"].Value;
                    if (!string.IsNullOrEmpty(id))
                    {
                        SurveyAnswer ans;
                        if (m_answers.answers.TryGetValue(id, out ans))
                        {
                            // The cell holds the significance's value member, which is cast to
                            // double.
                            ans.significance = (double)val;
                        }
                        else
                        {
                            m_answers.answers.Add(id, new SurveyAnswer { id = id, significance = (double)val });
                        }
                        // A significance change can alter the weights of this row and its
                        // siblings, so the parent's children are recomputed before all results.
                        UpdateWeight((string)treeGridView1.Rows[e.RowIndex].Cells["fid"].Value);
                        UpdateAllResults();
                    }

                }
            }
            // Comments are stored even when null or empty and trigger no recomputation.
            if (e.RowIndex >= 0 && e.ColumnIndex == m_comment)
            {
                var val = treeGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                if (m_answers != null)
                {
                    string id = (string)treeGridView1.Rows[e.RowIndex].Cells["qid"].Value;
                    if (!string.IsNullOrEmpty(id))
                    {
                        SurveyAnswer ans;
                        if (m_answers.answers.TryGetValue(id, out ans))
                        {
                            ans.comment = (string)val;
                        }
                        else
                        {
                            m_answers.answers.Add(id, new SurveyAnswer { id = id, comment = (string)val });
                        }
                    }
                }
            }
        }



        private void UpdateWeight(string parent)
        {
            // Any exception from the lookups ends the update silently, and rows not yet reached
            // keep their previous weights.
            try
            {

                // Total over the children of parent, taken with the current answers, which may be
                // null.
                double weightSum = m_root.WeightSum(parent, m_answers);

                SurveyFolder folder;
                var childs = m_root.FindChilds(parent, out folder).ToList();
                foreach (var item in childs)
                {
                    // Null if no row has this id; the access below then throws and the catch ends
                    // the loop.
                    var grow = FindRow(item.id);

                    // With a total of zero or less, only folder children get a value, 1/n of the
                    // sibling count. Question rows keep their old value.
                    if (weightSum > 0)
                    {
                        var i2 = m_root.FindItem(item.id, out folder);
                        // Each child's weight is its own Weight divided by the total: a Weight of
                        // 2 with a total of 8 gives 0.25, shown as 25%.
                        grow.Cells["weight"].Value = i2.Weight(m_answers) / weightSum;
                    }
                    else if (item is SurveyFolder)
                    {
                        // For example, four siblings give each folder 0.25.
                        grow.Cells["weight"].Value = 1.0 / childs.Count;
                    }
                }
            }
            catch (Exception )
            {
            }
        }



        private void UpdateResult(string id)
        {
            try
            {
                int n = 0;
                SurveyItem item;
                // The root has no parent folder, so n is 0 for it; any other item gets the item
                // count of its parent folder as n.
                if (id == m_root.id)
                {
                    item = m_root;
                    n = 0;
                }
                else
                {
                    SurveyFolder parent;
                    item = m_root.FindItem(id, out parent);
                    n = parent.Items().Count();
                }

                var grow = FindRow(id);

                // This is a double division, so a Nenner of zero gives infinity or NaN instead of
                // an exception, and that value is stored and classified.
                double result = item.Zähler(m_answers, n) / item.Nenner(m_answers, n);
                grow.Cells["result"].Value = result;

                for (int i = 0; i < m_def.scales.Length; i++)
                {
                    // Classify may return null, which leaves that scale's cell empty.
                    grow.Cells["result" + i.ToString()].Value = m_def.scales[i].Classify(result)?.rating;
                }
                
            }
            catch (Exception )
            {
            }

        }

        private void UpdateAllResults()
        {
            // Does nothing until SetAnswer has supplied a collection; after that, every row with a
            // non-empty qid is recomputed.
            if (m_answers != null)
            {
                foreach (DataGridViewRow row in treeGridView1.Rows)
                {
                    string id = (string)row.Cells["qid"].Value;
                    if (!string.IsNullOrEmpty(id))
                    {
                        UpdateResult(id);
                    }
                }
            }
        }

        private DataGridViewRow FindRow(string qid)
        {
            // Linear search over all rows; string.Equals(object) matches only string cells with
            // equal text, so rows with a null qid never match, and null is returned when no row
            // does.
            return treeGridView1.Rows
                .Cast<DataGridViewRow>()
                .Where(x => qid.Equals(x.Cells["qid"].Value))
                .FirstOrDefault();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the grid and its event wiring only; all columns are added in OnLoad once the
        /// definition is known.
        /// </summary>
        private void InitializeComponent()
        {
            this.treeGridView1 = new TGV();
            ((ISupportInitialize)(this.treeGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // treeGridView1
            // 
            this.treeGridView1.AllowCollapseGroups = true;
            this.treeGridView1.AllowUserToAddRows = false;
            this.treeGridView1.AllowUserToDeleteRows = false;
            this.treeGridView1.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) 
            | AnchorStyles.Left) 
            | AnchorStyles.Right)));
            this.treeGridView1.BorderStyle = BorderStyle.None;
            this.treeGridView1.ColumnHeadersHeight = 100;
            this.treeGridView1.GroupTitleColumn = null;
            this.treeGridView1.GroupTitleSpan = true;
            this.treeGridView1.Location = new Point(3, 3);
            this.treeGridView1.Name = "treeGridView1";
            this.treeGridView1.Size = new Size(953, 350);
            this.treeGridView1.TabIndex = 1;
            this.treeGridView1.CellContentClick += new DataGridViewCellEventHandler(this.treeGridView1_CellContentClick);
            this.treeGridView1.CellPainting += new DataGridViewCellPaintingEventHandler(this.treeGridView1_CellPainting);
            this.treeGridView1.CellValueChanged += new DataGridViewCellEventHandler(this.treeGridView1_CellValueChanged);
            // 
            // SurveyControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.treeGridView1);
            this.Name = "SurveyControl";
            this.Size = new Size(959, 356);
            ((ISupportInitialize)(this.treeGridView1)).EndInit();
            this.ResumeLayout(false);

        }
       
    }
}
