/*
 * Edits an ImpactData object stored in a document and shows a rendered report of it below the
 * input controls. SetDocument loads the ImpactData, subscribes to its PropertyChanged event, and
 * fills the year list, target-position grid, max-years spinner, extra-position picker and
 * cumulative checkbox from it. Each control's change handler writes back into the ImpactData. Its
 * setter then raises PropertyChanged, which calls UpdateData to pass the data to the report
 * statements and re-render. Until SetDocument finds an ImpactData, every handler checks m_data for
 * null and does nothing.
 */
using norlebex.Risiken.Zielwert;
using Evdavik;
using Evdavik.Aggr;
//using Evdavik.Aggr.PositionList;
using Evdavik.Aggr.TreeHelper;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using teldarel.data;
using System.ComponentModel;
using Evdavik.Services;

namespace norlebex.Risiken
{
    public class FormUniversalImpact : UserControl, Evdavik.Render.IRendering, ICultureChanged
    {
        /// <summary>
        /// Document passed to SetDocument; SetData only renders once this is set, even though the
        /// constructor also receives a document.
        /// </summary>
        protected IDocument m_doc;
        /// <summary>
        /// Plan-year statements wrapped from the document; the length of its Content gives the
        /// number of selectable periods.
        /// </summary>
        protected SafeWrap<Jahresabschluesse> m_plan;
        protected readonly Evdavik.Render.RenderedForm m_form;
        protected readonly Evdavik.Render.Paragraph m_rc;
        /// <summary>
        /// Settings being edited; null until SetDocument finds them in the document.
        /// </summary>
        private ImpactData m_data;
        /// <summary>
        /// Same list instance as m_data.Zielposition, bound to the grid so row edits change the
        /// data object directly.
        /// </summary>
        private BindingList<Zielposition> m_ziele;

#pragma warning disable IDE0052
        /// <summary>
        /// Drop-down tree for picking one extra position; only writeable positions are offered,
        /// after a leading "(keine)" node.
        /// </summary>
        private readonly TreeEditorElement m_tree;
        private readonly CheckBox m_boxkumulative;
        /// <summary>
        /// Kept as a field so the grid's position column keeps showing a tree of non-writeable
        /// positions.
        /// </summary>
        private readonly TreeInGridHelper m_tig;
#pragma warning restore IDE0052

        private IContainer components;
        internal Label Label1;
        internal ComboBox YearBox;
        internal Label label3;
        internal Label label2;
        private RadGridView radGridView1;
        private RadDropDownButton radDropDownButton1;
        private NumericUpDown numericUpDown1;

        /// <summary>
        /// Initializes a new instance of the <see cref="FormUniversalImpact"/> class.
        /// </summary>
        /// <param name="doc">The document.</param>
        public FormUniversalImpact(IDocument doc)
        {
            InitializeComponent();

            var localizer = _CentralServices.Translator(Central.Instance);
            // Choices for the violation column: Key is stored in Zielposition.Verletzung and the
            // localized Value is displayed.
            var ausloeser = new List<KeyValuePair<Zielverletzung, string>>
            {
                new KeyValuePair<Zielverletzung, string>(Zielverletzung.Less, localizer["Unimpact.Weniger"]),
                new KeyValuePair<Zielverletzung, string>(Zielverletzung.More, localizer["Unimpact.Mehr"]),
                new KeyValuePair<Zielverletzung, string>(Zielverletzung.Distance, localizer["Unimpact.Exakt"])
            };
            ResourceCulture.Handle(this);
            // CreateRI runs before any document is set, so the statements first receive a null
            // m_data.
            m_rc = new Evdavik.Render.Paragraph(CreateRI(), this);
            m_plan = JA.PLANJAHRESABSCHLUESSE.Wrap(doc);
            m_form = new Evdavik.Render.RenderedForm(new Evdavik.Render.Report(m_rc));
            m_form.Location = new System.Drawing.Point(16, 150);
            // The report fills the area below the inputs from y=150 down, with a 16 px margin on
            // both sides, and grows with the control through the anchors.
            m_form.Size = new System.Drawing.Size(Width - 32, Height - 150);
            m_form.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Controls.Add(m_form);

            m_tig = new TreeInGridHelper(radGridView1, "columnPosition", new PositionTreeHelper(doc, x => !x.Writeable));

            // Binds the columns to the Zielposition properties Verletzung, Name and Grenze.
            var dd = (GridViewComboBoxColumn)radGridView1.Columns["columnVerletzung"];
            dd.DisplayMember = "Value";
            dd.ValueMember = "Key";
            dd.DataSource = ausloeser;
            dd.FieldName = "Verletzung";
            ((GridViewComboBoxColumn)radGridView1.Columns["columnPosition"]).FieldName = "Name";
            ((GridViewDecimalColumn)radGridView1.Columns["columnGrenze"]).FieldName = "Grenze";

            radGridView1.AddNewRowPosition = SystemRowPosition.Bottom;

            m_tree = new TreeEditorElementButton(radDropDownButton1);
            m_tree.Helper = new PositionTreeHelper(doc, x => x.Writeable);
            m_tree.TreeView.Nodes.Add("(keine)");
            m_tree.Initialize();

            // The button's text changes when a tree node is picked, so TextChanged is used as the
            // selection-changed signal.
            radDropDownButton1.TextChanged += RadDropDownButton1_TextChanged;
            numericUpDown1.ValueChanged += NumericUpDown1_ValueChanged;
            numericUpDown1.Minimum = 0;

            // Grid edits change list items without going through ImpactData setters, so validation
            // of the grid triggers a re-render instead.
            radGridView1.Validated += RadGridView1_Validated;

            // kumulative
            m_boxkumulative = new CheckBox();
            // Created in code and placed between the picker row and the report area.
            m_boxkumulative.Text = localizer["Unimpact.EinschlagKum"];
            m_boxkumulative.Location = new System.Drawing.Point(30, 110);
            m_boxkumulative.AutoSize = true;
            m_boxkumulative.CheckedChanged += Cb_CheckedChanged;
            Controls.Add(m_boxkumulative);
        }

        /// <summary>
        /// Runs the action and reports any exception to the central error handler instead of
        /// letting it reach the event loop.
        /// </summary>
        public void ErrorHandled(Action action)
        {
            try
            {
                action();
            }
            catch (Exception e)
            {
                _CentralServices.ErrorHandler(Central.Instance).ReportError(e);
            }
        }

        private void RadGridView1_Validated(object sender, EventArgs e)
        {
            ErrorHandled(() =>
            {
                if (m_data != null) UpdateData();
            });
        }

        /// <summary>
        /// Fires for every ImpactData property change, including those made by this control's own
        /// handlers, so each edit re-renders.
        /// </summary>
        private void M_data_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            UpdateData();
        }

        /// <summary>
        /// Creates the report.
        /// </summary>
        /// <returns></returns>
#pragma warning disable S3251 // Implementations should be provided for "virtual" methods
        public virtual Evdavik.Render.RenderInfo[] CreateRI()
#pragma warning restore S3251 // Implementations should be provided for "virtual" methods
        {
            // Builds two statements, a multi-year and a fixed-year view, both fed the same m_data;
            // the finally block restores the cursor even if construction throws.
            Cursor = System.Windows.Forms.Cursors.WaitCursor;
            try
            {
                var r = new RenderUniversalImpactMultiYear();
                r.SetData(m_data);

                var r2 = new RenderUniversalImpactFixedYear();
                r2.SetData(m_data);

                return new Evdavik.Render.RenderInfo[]{
                    r,
                    r2
                };
            }
            finally
            {
                Cursor = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        ///culture changed.
        /// </summary>
        public void OnCultureChanged()
        {
        }

        public System.Drawing.Image PaintSelectionToImage()
        {
            return m_form.PaintSelectionToImage();
        }

        public System.Drawing.Image PaintToImage()
        {
            return m_form.PaintToImage();
        }

        public void Render()
        {
            m_form.render();
        }

        /// <summary>
        /// Has no effect until SetDocument has stored a document.
        /// </summary>
        public void SetData(Evdavik.Render.Paragraph r)
        {
            if (m_doc != null)
                SetDataRI(r, m_doc);
        }

        /// <summary>
        /// Sets the data ri.
        /// </summary>
        /// <param name="r">The r.</param>
        /// <param name="doc">The doc.</param>
#pragma warning disable S3251 // Implementations should be provided for "virtual" methods
        public virtual void SetDataRI(Evdavik.Render.Paragraph r, IDocument doc)
#pragma warning restore S3251 // Implementations should be provided for "virtual" methods
        {
            UseWaitCursor = true;
            m_plan = JA.PLANJAHRESABSCHLUESSE.Wrap(doc);
            // If the plan now has fewer years than the selected index, the period is reset to the
            // first year; setting SelectedIndex also runs YearBox_SelectedIndexChanged.
            if (YearBox.SelectedIndex >= m_plan.Content.Length)
            {
                m_data.Period = 0;
                YearBox.SelectedIndex = 0;
            }
            ((RenderUniversalImpactMultiYear)r[0]).SetData(m_data);
            ((RenderUniversalImpactMultiYear)r[0]).SetDocument(doc);

            UseWaitCursor = false;
        }

        public void SetDocument(IDocument doc)
        {
            m_doc = doc;
            m_plan = JA.PLANJAHRESABSCHLUESSE.Wrap(doc);
            var label = Evdavik.Aggr.DefaultResultLabel.Create(doc);

            // Detaches from the previous document's data so its changes no longer re-render this
            // view.
            if (m_data != null) m_data.PropertyChanged -= M_data_PropertyChanged;
            m_data = doc.Get<ImpactData>(norlebex.gesamtrating.GR.ImpactData);
            YearBox.Items.Clear();
            if (m_data != null)
            {
                m_data.PropertyChanged += M_data_PropertyChanged;
                // One entry per plan year, named by the period label in short form; for example, 3
                // plan years give the entries 0 to 2.
                YearBox.Items.AddRange(Enumerable.Range(0, m_plan.Content.Length).Select(x =>
                label.Period.NumberToName(x, Evdavik.Formatting.FormatGrading.Short)).ToArray());
                // Clamps the stored period to the last entry: a Period of 5 with 3 entries selects
                // index 2, and the handler then writes 2 back. With no entries, the result is -1,
                // meaning no selection.
                YearBox.SelectedIndex = Math.Min(YearBox.Items.Count - 1, m_data.Period);
                m_ziele = m_data.Zielposition;
                radGridView1.DataSource = m_ziele;
            }
            else
            {
                radGridView1.DataSource = null;
            }

            if (m_data != null)
            {
                // A null limit is shown as 0; NumericUpDown1_ValueChanged maps 0 back to null.
                if (m_data.MaxPeriods.HasValue)
                    numericUpDown1.Value = m_data.MaxPeriods.Value;
                else
                    numericUpDown1.Value = 0;

                // Only the first stored extra position is shown, because picking writes back a
                // one-element array.
                if (m_data.MorePositions != null && m_data.MorePositions.Length > 0)
                    m_tree.Selected = m_data.MorePositions[0];
                else
                    m_tree.Selected = null;

                m_boxkumulative.Checked = m_data.Kumulative;
            }

            // Renders even when the document holds no ImpactData.
            UpdateData();
        }

        public Evdavik.Render.RenderInfo[] Selection
        {
            get => m_form.Selection;
        }

        /// <summary>
        /// Passes m_data to the first two statements when they are multi-year renderers, then
        /// renders. Errors are reported rather than thrown, and the invalidate after the finally
        /// block repaints in either case.
        /// </summary>
        private void UpdateData()
        {
            try
            {
                Cursor = System.Windows.Forms.Cursors.WaitCursor;
                var st = m_rc.Statements();
                (st[0] as RenderUniversalImpactMultiYear)?.SetData(m_data);
                (st[1] as RenderUniversalImpactMultiYear)?.SetData(m_data);

                Render();
            }
            catch (Exception e)
            {
                _CentralServices.ErrorHandler(Central.Instance).ReportError(e);
            }
            finally
            {
                Cursor = System.Windows.Forms.Cursors.Default;
            }
            m_form.Invalidate();
        }

        private void YearBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_data != null) m_data.Period = YearBox.SelectedIndex;
        }

        private void RadDropDownButton1_TextChanged(object sender, EventArgs e)
        {
            // Replaces the whole array with the single selected position.
            if (m_data != null) m_data.MorePositions = new[] { m_tree.Selected };
        }

        private void NumericUpDown1_ValueChanged(object sender, EventArgs e)
        {
            if (m_data != null)
            {
                // The decimal is floored and 0 is stored as null (no limit); for example, 3 gives
                // 3 and 0 gives null.
                var v = (int)Math.Floor(numericUpDown1.Value);
                m_data.MaxPeriods = v != 0 ? (int?)v : null;
            }
        }

        private void Cb_CheckedChanged(object sender, EventArgs e)
        {
            if (m_data != null) m_data.Kumulative = ((CheckBox)sender).Checked;
        }

        protected override void Dispose(bool disposing)
        {
            // Unsubscribes so the data object no longer holds a reference to this control.
            if (disposing && m_data != null)
                m_data.PropertyChanged -= M_data_PropertyChanged;
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout; the constructor finds the grid columns by the names set here.
        /// </summary>
        private void InitializeComponent()
        {
            var columnPosition = new GridViewComboBoxColumn();
            var columnVerletzung = new GridViewComboBoxColumn();
            var columnGrenze = new GridViewDecimalColumn();
            var tableViewDefinition1 = new TableViewDefinition();
            this.Label1 = new Label();
            this.YearBox = new ComboBox();
            this.label3 = new Label();
            this.label2 = new Label();
            this.radGridView1 = new RadGridView();
            this.radDropDownButton1 = new RadDropDownButton();
            this.numericUpDown1 = new NumericUpDown();
            ((ISupportInitialize)this.radGridView1).BeginInit();
            ((ISupportInitialize)this.radGridView1.MasterTemplate).BeginInit();
            ((ISupportInitialize)this.radDropDownButton1).BeginInit();
            ((ISupportInitialize)this.numericUpDown1).BeginInit();
            this.SuspendLayout();
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.BackColor = System.Drawing.Color.Transparent;
            this.Label1.Location = new System.Drawing.Point(37, 24);
            this.Label1.Margin = new Padding(11, 0, 11, 0);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(27, 13);
            this.Label1.TabIndex = 3;
            this.Label1.Text = "Jahr";
            // 
            // YearBox
            // 
            this.YearBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.YearBox.DropDownWidth = 200;
            this.YearBox.Location = new System.Drawing.Point(198, 11);
            this.YearBox.Margin = new Padding(11);
            this.YearBox.Name = "YearBox";
            this.YearBox.Size = new System.Drawing.Size(234, 21);
            this.YearBox.TabIndex = 2;
            this.YearBox.SelectedIndexChanged += new EventHandler(this.YearBox_SelectedIndexChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.BackColor = System.Drawing.Color.Transparent;
            this.label3.Location = new System.Drawing.Point(37, 70);
            this.label3.Margin = new Padding(11, 0, 11, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(134, 13);
            this.label3.TabIndex = 7;
            this.label3.Text = "Weitere Änderungsposition";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.BackColor = System.Drawing.Color.Transparent;
            this.label2.Location = new System.Drawing.Point(37, 43);
            this.label2.Margin = new Padding(11, 0, 11, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(115, 13);
            this.label2.TabIndex = 17;
            this.label2.Text = "Maximale Anzahl Jahre";
            // 
            // radGridView1
            // 
            this.radGridView1.Location = new System.Drawing.Point(446, 11);
            this.radGridView1.Margin = new Padding(11);
            // 
            // 
            // 
            this.radGridView1.MasterTemplate.AddNewRowPosition = SystemRowPosition.Bottom;
            this.radGridView1.MasterTemplate.AllowColumnReorder = false;
            this.radGridView1.MasterTemplate.AutoGenerateColumns = false;
            columnPosition.HeaderText = "Zielposition";
            columnPosition.Name = "columnPosition";
            columnPosition.Width = 300;
            columnVerletzung.HeaderText = "Verletzung";
            columnVerletzung.Name = "columnVerletzung";
            columnVerletzung.Width = 200;
            columnGrenze.HeaderText = "Grenzwert";
            columnGrenze.Name = "columnGrenze";
            columnGrenze.Width = 100;
            this.radGridView1.MasterTemplate.Columns.AddRange(new GridViewDataColumn[] {
            columnPosition,
            columnVerletzung,
            columnGrenze});
            this.radGridView1.MasterTemplate.ViewDefinition = tableViewDefinition1;
            this.radGridView1.Name = "radGridView1";
            this.radGridView1.ShowGroupPanel = false;
            this.radGridView1.Size = new System.Drawing.Size(1117, 130);
            this.radGridView1.TabIndex = 18;
            // 
            // radDropDownButton1
            // 
            this.radDropDownButton1.Location = new System.Drawing.Point(198, 70);
            this.radDropDownButton1.Margin = new Padding(6);
            this.radDropDownButton1.Name = "radDropDownButton1";
            this.radDropDownButton1.Size = new System.Drawing.Size(237, 26);
            this.radDropDownButton1.SvgImageXml = null;
            this.radDropDownButton1.TabIndex = 19;
            this.radDropDownButton1.Text = "radDropDownButton1";
            this.radDropDownButton1.ThemeName = "ControlDefault";
            // 
            // numericUpDown1
            // 
            this.numericUpDown1.Location = new System.Drawing.Point(395, 43);
            this.numericUpDown1.Name = "numericUpDown1";
            this.numericUpDown1.Size = new System.Drawing.Size(37, 20);
            this.numericUpDown1.TabIndex = 20;
            // 
            // FormUniversalImpact
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.numericUpDown1);
            this.Controls.Add(this.radDropDownButton1);
            this.Controls.Add(this.radGridView1);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.YearBox);
            this.Controls.Add(this.label2);
            this.Margin = new Padding(11);
            this.Name = "FormUniversalImpact";
            this.Size = new System.Drawing.Size(3546, 1097);
            ((ISupportInitialize)this.radGridView1.MasterTemplate).EndInit();
            ((ISupportInitialize)this.radGridView1).EndInit();
            ((ISupportInitialize)this.radDropDownButton1).EndInit();
            ((ISupportInitialize)this.numericUpDown1).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
