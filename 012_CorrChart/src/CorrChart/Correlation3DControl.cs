/*
 * Shows how two simulated results are distributed together, as a 3D surface of relative
 * frequencies. SetData fills the period and alternative boxes, prunes the result trees to
 * positions that carry a simulated vector, and restores the last selections from user settings.
 * UpdateCharts then gets a CrossCorrelationData grid from Correlation3DDataService, resets the
 * three cut windows and assigns Data, whose setter redraws through SetSurface. SetSurface keeps
 * the grid cells inside the X and Y index windows, clamps each count to the Z window and divides
 * it by the sample count. While m_set is true the change handlers do nothing; otherwise each one
 * redraws and then stores its selection under a key that starts with "Corr3D.".
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Evdavik;
using static Plot3D.Graph3D;
using Evdavik.BaseCtrl;
using Plot3D;
using Evdavik.Aggr;
using static Evdavik.Aggr.PositionList;
using Evdavik.Aggr.TreeHelper;
using Evdavik.Sim;
// using DropZone.Attributes;
using Evdavik.DropZone;
using System.Drawing;
using Evdavik.Documents;
// using Evdavik.SimBody.Results;
// using Evdavik.Service;
using Evdavik.Services;
using ResultLabel = Evdavik.Formatting.ResultLabel;
// using Render;

namespace CorrChart
{
    public partial class Correlation3DControl : BaseControl
    {
        /// <summary>
        /// Findings from the last SetData call; UpdateCharts does nothing while it or its Result is
        /// null.
        /// </summary>
        private IROFindings m_sim;
        /// <summary>
        /// Stays true while the constructor or SetData fill controls in code, so the change
        /// handlers neither redraw nor overwrite the saved settings with half-set values.
        /// </summary>
        private bool m_set;
        ResultLabel m_namer;
        /// <summary>
        /// Each tree editor drives one dropdown button; its Selected value is the result name used
        /// for the X axis (tree 1) or the Y axis (tree 2).
        /// </summary>
        readonly TreeEditorElement m_tree1;
        readonly TreeEditorElement m_tree2;

        /// <summary>
        /// Last computed frequency grid; SetSurface does nothing while it is null.
        /// </summary>
        CrossCorrelationData m_data;
        UserSettings m_settings;

        /// <summary>
        /// Z window in percent of the largest cell count; it is set by the rangeRotation bar and
        /// reset to 0..100 by UpdateCharts.
        /// </summary>
        DisplayRange m_cutZ;
        /// <summary>
        /// X and Y windows are grid index ranges within 0..gridsteps. m_cutX follows
        /// rangeInclination and m_cutY follows rangeElevation.
        /// </summary>
        DisplayRange m_cutX;
        DisplayRange m_cutY;

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.ComboBox BoxAlternative1;
        internal System.Windows.Forms.Label LabelAlternative1;
        internal System.Windows.Forms.Label LabelJahr1;
        internal System.Windows.Forms.ComboBox boxJahr1;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.ComboBox boxJahr2;
        internal System.Windows.Forms.ComboBox BoxAlternative2;
        private System.Windows.Forms.TrackBar trackRotation;
        private System.Windows.Forms.TrackBar trackInclination;
        private System.Windows.Forms.Label label3;
        private Plot3D.Graph3D graph3D1;
        private System.Windows.Forms.TrackBar trackElevation;
        private Telerik.WinControls.UI.RadDropDownButton radDropDownButton2;
        private Telerik.WinControls.UI.RadDropDownButton radDropDownButton1;
        private Telerik.WinControls.UI.RadTrackBar rangeRotation;
        private Telerik.WinControls.UI.RadTrackBar rangeInclination;
        private Telerik.WinControls.UI.RadTrackBar rangeElevation;
        private System.Windows.Forms.Label lblMessage;
        private Telerik.WinControls.UI.RadLabel radLabel4;
        private Telerik.WinControls.UI.RadLabel radLabel3;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadLabel radLabel1;
        private System.Windows.Forms.Label label2;

        public Correlation3DControl()
        {
            InitializeComponent();

            // Before SetData runs, both trees use a helper filtered by
            // TemplateAttributes.AllowResult; SetData later replaces it with one built from the
            // generator's list.
            PositionTreeHelper pth = new PositionTreeHelper(null, x => Evdavik.Aggr.Tools.TemplateAttributes.AllowResult(x));
            m_tree1 = new TreeEditorElement(radDropDownButton1);
            InitializeTree(m_tree1, pth);
            m_tree2 = new TreeEditorElement(radDropDownButton2);
            InitializeTree(m_tree2, pth);

            // m_set stays true until the end of construction, so the text changes made below do
            // not call UpdateCharts.
            m_set = true;
            trackElevation.BackColor = BaseColors.Background;
            trackRotation.BackColor = BaseColors.Background;
            trackInclination.BackColor = BaseColors.Background;
            rangeElevation.BackColor = Color.Transparent;
            rangeInclination.BackColor = Color.Transparent;
            rangeRotation.BackColor = Color.Transparent;
            // BaseColors is used through its type name, so this is a static event; Dispose removes
            // the handler again.
            BaseColors.PropertyChanged += BaseColors_PropertyChanged;
            // The graph moves its view angles through these track bars; their values are saved by
            // the track*_ValueChanged and trackRotation_Validated handlers.
            graph3D1.AssignTrackBars(trackInclination, trackElevation, trackRotation);
            Color[] schema = ColorSchema.GetSchema(ColorSchema.eSchema.Rainbow2);
            graph3D1.ColorScheme = new ColorSchemeTools(schema, 3);
            graph3D1.Raster = Graph3D.eRaster.Labels;
            graph3D1.FormatAxisInterval += Graph3D1_FormatAxisInterval;

            radDropDownButton1.Text = string.Empty;
            radDropDownButton2.Text = string.Empty;
            // The handlers are attached only after the texts are cleared, so clearing them does
            // not run the handlers.
            radDropDownButton1.TextChanged += RadDropDownButton1_TextChanged;
            radDropDownButton2.TextChanged += RadDropDownButton2_TextChanged;
            m_set = false;
        }

        /// <summary>
        /// Picks a number format for the axis labels from the tick interval. nk is the count of
        /// decimals needed to show that interval: 0.25 gives nk = 1, and 0.005 gives nk = 3.
        /// </summary>
        private void Graph3D1_FormatAxisInterval(Graph3D.AxisIntervalParam param)
        {
            int nk = -(int)Math.Floor(Math.Log10(param.Interval));
            string format = null;
            // On the Z axis a relative frequency is shown as a percent, which uses two of those
            // decimals. An interval of 0.2 gives "0%", and 0.005 gives "0." plus one zero, which
            // is "0.0%".
            if (param.Axis == Graph3D.eCoord.Z)
            {
                if (param.Interval > 0.01)
                    format = "0%";
                else
                    format = "0." + string.Empty.PadLeft(nk - 2, '0') + "%";
            }
            else if (param.Interval >= 1.0)
                format = "#,##0";
            else
                format = "#,##0." + string.Empty.PadLeft(nk, '0');

            // On X and Y, an interval of 5 gives "#,##0", and 0.25 gives "#,##0.0".
            graph3D1.SetAxisLabelFormat(param.Axis, format);
        }

        static private void InitializeTree(Evdavik.Aggr.TreeHelper.TreeEditorElement te1, PositionTreeHelper pth)
        {
            te1.Helper = pth;
            // The "(keine)" entry is added before Initialize, so the tree has an entry even when
            // the helper offers no positions.
            te1.TreeView.Nodes.Add("(keine)");
            te1.Initialize();
        }

        private void RadDropDownButton2_TextChanged(object sender, EventArgs e)
        {
            // Redraws first and then saves the choice, so a failing redraw does not stop the
            // selection from being kept.
            if (m_set) return;

            UpdateCharts();

            if (m_settings != null)
                m_settings.SetValue(Prefix + "Ergebnis2", Ergebnis2);
        }

        private void RadDropDownButton1_TextChanged(object sender, EventArgs e)
        {
            if (m_set) return;

            UpdateCharts();

            if (m_settings != null)
                m_settings.SetValue(Prefix + "Ergebnis1", Ergebnis1);
        }


        /// <summary>
        /// Setting Data draws at once using the current cut windows, so m_cutX, m_cutY and m_cutZ
        /// must already be set, which UpdateCharts does just before it assigns Data.
        /// </summary>
        public CrossCorrelationData Data
        {
            get
            {
                return m_data;
            }
            set
            {
                m_data = value;
                SetSurface();
            }
        }

        void SetSurface()
        {
            if (m_data == null) return;
            double loops = m_data.Loops;

            // There is one point for each grid cell inside the X and Y windows. DisplayRange keeps
            // its width at 1 or more, so the array is never empty.
            cPoint3D[,] nozer = new cPoint3D[m_cutX.Width, m_cutY.Width];


            // This maps the percent window onto real counts. With a window of 10..50 and MaxValue
            // 200 the allowed counts are 20..100.
            ValueRange cutZAt = m_cutZ.ApplyActualRange(0, m_data.MaxValue);

            // Loop indices are absolute grid indices; subtracting the window minimum gives the
            // array slot. X and Y values come from each vector's scale, and Z is the count after
            // clamping, divided by the number of samples.
            for (int i = m_cutX.Minimum; i < m_cutX.Maximum; i++)
            {
                for (int j = m_cutY.Minimum; j < m_cutY.Maximum; j++)
                {
                    nozer[i - m_cutX.Minimum, j - m_cutY.Minimum] = new cPoint3D(
                        m_data.Scale1.IndexToValue(i),
                        m_data.Scale2.IndexToValue(j),
                        cutZAt.CutValue(m_data.Frequence[i, j]) / loops);
                }
            }
            // cutZAt is a local struct, so the counts that CutValue adds up stay in this variable
            // across the loops. SumUncut is the total count of the shown cells whose value lay
            // inside the Z window.
            int sumUncut = cutZAt.SumUncut;
            // The message stays empty only when every sample is counted. Samples in cells outside
            // the X or Y window, or whose count was clamped, make the total smaller.
            if (sumUncut == m_data.Loops)
                lblMessage.Text = string.Empty;
            else
            {
                // Example: Loops 1000 with 950 samples counted gives "950/1000 95.0%".
                lblMessage.Text = string.Format("Dargestellter Stichprobenumfang {0}/{1}  {2:0.0%}", sumUncut, m_data.Loops, sumUncut / loops);
            }

            // Each axis legend joins the chosen result, period and alternative, so it matches what
            // UpdateCharts asked for.
            graph3D1.AxisX_Legend = radDropDownButton1.Text + " " + boxJahr1.Text + " " + BoxAlternative1.Text;
            graph3D1.AxisY_Legend = radDropDownButton2.Text + " " + boxJahr2.Text + " " + BoxAlternative2.Text;
            graph3D1.AxisZ_Legend = "rel. Häufigkeit";
            // The points are handed over with separate normalization and a null third argument.
            graph3D1.SetSurfacePoints(nozer, Graph3D.eNormalize.Separate, null);

        }

        private void BaseColors_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            trackElevation.BackColor = BaseColors.Background;
            trackRotation.BackColor = BaseColors.Background;
            trackInclination.BackColor = BaseColors.Background;
        }

        string Prefix
        {
            get
            {
                return "Corr3D.";
            }
        }

        #region SetData

        /// <summary>
        /// Needs a non-null namer and settings; otherwise it throws ArgumentNullException before
        /// changing any control. A null sim leaves the period and alternative boxes empty and
        /// enables no result. It throws InvalidProgramException when the generator reports failure.
        /// </summary>
        public void SetData(IROFindings sim, DateTime firstyear, ResultLabel namer, UserSettings settings,
            norlebex.Risiken.SupportedResultListGenerator generator)
        {
            m_sim = sim;
            m_namer = namer ?? throw new ArgumentNullException("HistogrammCompare.namer");
            m_settings = settings ?? throw new ArgumentNullException("HistogrammCompare.settings");
            // m_set stays raised while the boxes are filled and the trees are rebuilt; at the end
            // it is cleared and one UpdateCharts call draws the restored selection.
            m_set = true;

            boxJahr1.Items.Clear();
            boxJahr2.Items.Clear();
            BoxAlternative1.Items.Clear();
            BoxAlternative2.Items.Clear();

            if (sim != null)
            {
                // Math.Max(1, …) makes sure each box gets at least one entry. When there is only
                // one alternative, AlternativeName gives an empty string.
                for (int i = 0; i < Math.Max(1, sim.MaxPeriods); i++)
                {
                    boxJahr1.Items.Add(namer.Period.NumberToName(i, Evdavik.Formatting.FormatGrading.Long));
                    boxJahr2.Items.Add(namer.Period.NumberToName(i, Evdavik.Formatting.FormatGrading.Long));
                }

                boxJahr1.SelectedIndex = 0;
                boxJahr2.SelectedIndex = 0;

                for (int i = 0; i < Math.Max(1, sim.MaxAlternatives); i++)
                {
                    BoxAlternative1.Items.Add(AlternativeName(i));
                    BoxAlternative2.Items.Add(AlternativeName(i));
                }

            }

            // The generator builds the full list of positions that can be chosen; afterwards it is
            // cut down to results that were actually simulated.
            generator.Run(null);
            var allen = generator.ResultList.Cast<DisplayPosition>().ToList();
            if (allen == null || !generator.bSuccessfull)
                throw new InvalidProgramException("Correlation initialization failed");

            // These are the names of the results that have a SimulatedVector, compared without
            // regard to case.
            HashSet<string> enabled = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
            if (sim != null)
            {
                foreach (Result res in sim.Result)
                {
                    if (res.SimulatedVector != null)
                        enabled.Add(res.Name.Name);
                }
            }

            // ToList takes a copy of the matches first, so the list is not changed while Where is
            // still reading it.
            foreach (DisplayPosition dp in allen.Where(x => !CheckNodes(x, enabled)).ToList())
                allen.Remove(dp);

            // Both trees share one helper built from the pruned list.
            PositionTreeHelper pth = new PositionTreeHelper(allen, false);
            InitializeTree(m_tree1, pth);
            InitializeTree(m_tree2, pth);
            // The saved result name is restored. If none is saved, the first name the enabled set
            // returns is used.
            m_tree1.Selected = m_settings.GetValue<string>(Prefix + "Ergebnis1", enabled.FirstOrDefault());
            m_tree2.Selected = m_settings.GetValue<string>(Prefix + "Ergebnis2", enabled.FirstOrDefault());

            // The period and alternative indexes are restored from settings and fall back to 0.
            CBoxSelection.SetIndex(boxJahr1, m_settings.GetValue<int>(Prefix + "Jahr1", 0), 0);
            CBoxSelection.SetIndex(boxJahr2, m_settings.GetValue<int>(Prefix + "Jahr2", 0), 0);
            CBoxSelection.SetIndex(BoxAlternative1, m_settings.GetValue<int>(Prefix + "Alternative1", 0), 0);
            CBoxSelection.SetIndex(BoxAlternative2, m_settings.GetValue<int>(Prefix + "Alternative2", 0), 0);

            m_set = false;
            UpdateCharts();
        }

        /// <summary>
        /// Prunes dp's subtree from the bottom up and tells the caller whether dp should stay. An
        /// enabled node always stays. Any other node is given IgnoreAttribute and stays only if
        /// some child survived. Example: a group that is not a result, with one enabled child and
        /// one leaf that is not enabled, loses the leaf, is marked and is kept.
        /// </summary>
        private bool CheckNodes(DisplayPosition dp, HashSet<string> enabled)
        {

            // The children to remove are collected with ToList before any are removed, so the
            // child collection is not changed while it is being read.
            foreach (DisplayPosition dp2 in dp.Children.Where(x => !CheckNodes(x, enabled)).ToList())
            {
                dp.RemoveChildren(dp2);
            }

            if (!enabled.Contains(dp.Name))
            {
                dp.SetAttribute(PositionTags.IgnoreAttribute);
                return dp.Children.Any();
            }
            else
                return true;

        }

        /// <summary>
        /// True only when sim has more than one alternative; with one or none, the alternative
        /// boxes show empty names.
        /// </summary>
        protected bool WithAlternatives
        {
            get
            {
                return m_sim != null && m_sim.MaxAlternatives > 1;
            }

        }

        protected string AlternativeName(int alternative)
        {
            if (!WithAlternatives) return string.Empty;
            return m_namer.Alternative.NumberToName(alternative, Evdavik.Formatting.FormatGrading.Short);
        }



        #endregion


        #region GetSeries

        /// <summary>
        /// Result name from tree 1, used for the X axis and the first vector; it is null when
        /// nothing is selected, and then UpdateCharts stops.
        /// </summary>
        string Ergebnis1
        {
            get
            {
                return m_tree1.Selected;
            }

        }


        string Ergebnis2
        {
            get
            {
                return m_tree2.Selected;
            }

        }

        #endregion


        /// <summary>
        /// Gets new data for the current selection. Each time, it resets the X and Y windows to the
        /// whole grid and Z to 0..100 %, then assigns Data, which redraws. Errors are passed to the
        /// central error handler and not thrown to the caller.
        /// </summary>
        protected void UpdateCharts()
        {
            if ((m_sim == null) || (m_sim.Result == null))
                return;

            try
            {
                if (Ergebnis1 == null || Ergebnis2 == null)
                    return;

                // A SelectedIndex of -1 (nothing chosen) makes CreateData return null, and then
                // nothing is redrawn.
                var service1 = new Correlation3DDataService(m_sim)
                {
                    Position1 = Ergebnis1,
                    Position2 = Ergebnis2,
                    Alternative1 = BoxAlternative1.SelectedIndex,
                    Alternative2 = BoxAlternative2.SelectedIndex,
                    Period1 = boxJahr1.SelectedIndex,
                    Period2 = boxJahr2.SelectedIndex
                };

                var hqdata = service1.CreateData();
                if (hqdata == null)
                    return;


                // The range bars are reset to match the new windows: rotation covers 0..100
                // percent, while elevation and inclination cover 0..gridsteps grid indices.
                int gridsize = CrossCorrelationData.gridsteps;
                m_cutX = new DisplayRange(0, gridsize);
                m_cutY = new DisplayRange(0, gridsize);
                m_cutZ = DisplayRange.FullRange;
                rangeRotation.Minimum = 0;
                rangeRotation.Maximum = 100;
                rangeRotation.Ranges[0].Start = 0;
                rangeRotation.Ranges[0].End = 100;
                rangeElevation.Minimum = 0;
                rangeElevation.Maximum = gridsize;
                rangeElevation.Ranges[0].Start = 0;
                rangeElevation.Ranges[0].End = gridsize;
                rangeInclination.Minimum = 0;
                rangeInclination.Maximum = gridsize;
                rangeInclination.Ranges[0].Start = 0;
                rangeInclination.Ranges[0].End = gridsize;

                // This is assigned last, so SetSurface sees the windows that were just reset.
                Data = hqdata;
            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }
        }

        private void comboBoxChartType_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

      
        /// <summary>
        /// A half-open integer window [Minimum, Maximum), used either as grid indices (X, Y) or as
        /// percent of the largest count (Z).
        /// </summary>
        struct DisplayRange
        {
            readonly public int Minimum;
            readonly public int Maximum;

            public DisplayRange(int min, int max)
            {
                this.Minimum = min;

                // Keeps Width at 1 or more: (30, 30) or (30, 10) becomes (30, 31).
                if (max <= min)
                    this.Maximum = min + 1;
                else
                    this.Maximum = max;
            }

            public int Width
            {
                get
                {
                    return Maximum - Minimum;
                }
            }

            /// <summary>
            /// Scales the percent bounds onto a count range with integer division. For 0..200 and a
            /// window of 25..75 the result is 50..150.
            /// </summary>
            public ValueRange ApplyActualRange(int AbsoluteMinValue, int AbsoluteMaxValue)
            {
                int delta = AbsoluteMaxValue - AbsoluteMinValue;

                return new ValueRange(
                    AbsoluteMinValue + (Minimum * delta) / 100,
                    AbsoluteMinValue + (Maximum * delta) / 100);
            }

            /// <summary>
            /// 0..100 percent, which is the whole count range.
            /// </summary>
            public static readonly DisplayRange FullRange =
                new DisplayRange(0, 100);

        }

        /// <summary>
        /// Clamps counts to [Minimum, Maximum] and counts only the values that were left unchanged.
        /// It is a mutable struct, so the totals build up only in the variable that calls CutValue.
        /// </summary>
        struct ValueRange
        {
            readonly public int Minimum;
            readonly public int Maximum;
            /// <summary>
            /// Number of values that CutValue returned unchanged.
            /// </summary>
            public int Uncut;
            /// <summary>
            /// Sum of the values that CutValue returned unchanged.
            /// </summary>
            public int SumUncut;
            public ValueRange(int min, int max)
            {
                Minimum = min;
                Maximum = max;
                Uncut = 0;
                SumUncut = 0;
            }

            /// <summary>
            /// Values outside the range are set to the nearest bound and are left out of both
            /// totals. With 20..100, an input of 5 returns 20 and an input of 40 adds 1 to Uncut
            /// and 40 to SumUncut.
            /// </summary>
            public int CutValue(int value)
            {
                if (value < Minimum)
                    return Minimum;
                else if (value > Maximum)
                    return Maximum;
                else
                {
                    Uncut++;
                    SumUncut += value;
                    return value;
                }
            }
        }

        #region Exports

        /// <summary>
        /// Puts a screenshot of the current 3D view into a DataObject in bitmap format, for
        /// copying.
        /// </summary>
        public DataObject GetCopyDataObject()
        {
            DataObject data = new DataObject();

            Bitmap map = graph3D1.GetScreenshot();
            data.SetData(DataFormats.Bitmap, map);

            return data;
        }

        private void BoxAlternative1_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // The same pattern as the result handlers: nothing happens while m_set is true;
                // otherwise it redraws first and then saves the index.
                if (m_set) return;

                UpdateCharts();

                if (m_settings != null)
                    m_settings.SetValue(Prefix + "Alternative1", BoxAlternative1.SelectedIndex);
            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }

        }

        private void BoxAlternative2_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (m_set) return;

                UpdateCharts();

                if (m_settings != null)
                    m_settings.SetValue(Prefix + "Alternative2", BoxAlternative2.SelectedIndex);
            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }

        }

        private void boxJahr2_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (m_set) return;

                UpdateCharts();

                if (m_settings != null)
                    m_settings.SetValue(Prefix + "Jahr2", boxJahr2.SelectedIndex);
            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }

        }

        private void boxJahr1_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (m_set) return;

                UpdateCharts();

                if (m_settings != null)
                    m_settings.SetValue(Prefix + "Jahr1", boxJahr1.SelectedIndex);
            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }

        }

        /// <summary>
        /// The view angles are saved whatever m_set is, because they do not depend on the data.
        /// </summary>
        private void trackElevation_ValueChanged(object sender, EventArgs e)
        {
            if (m_settings != null)
                m_settings.SetValue(Prefix + "Elevation", trackElevation.Value);
        }

        private void trackRotation_Validated(object sender, EventArgs e)
        {
            if (m_settings != null)
                m_settings.SetValue(Prefix + "Rotation", trackRotation.Value);
        }

        private void trackInclination_ValueChanged(object sender, EventArgs e)
        {
            if (m_settings != null)
                m_settings.SetValue(Prefix + "Inclination", trackInclination.Value);
        }

        #endregion


        private void comboBox1_TextChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// The elevation bar sets the Y index window. It redraws from the current data without
        /// getting new data.
        /// </summary>
        private void rangeElevation_RangeValueChanged(object sender, RangeChangedEventArgs e)
        {
            try
            {
                if (m_set)
                    return;

                // Range ends are rounded to whole indexes. DisplayRange makes an empty or reversed
                // range one cell wide.
                m_cutY = new DisplayRange(
                    (int)Math.Round(e.ChangedRange.Start),
                    (int)Math.Round(e.ChangedRange.End));

                SetSurface();

            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }
        }

        /// <summary>
        /// The inclination bar sets the X index window.
        /// </summary>
        private void rangeInclination_RangeValueChanged(object sender, RangeChangedEventArgs e)
        {
            try
            {
                if (m_set)
                    return;

                m_cutX = new DisplayRange(
                    (int)Math.Round(e.ChangedRange.Start),
                    (int)Math.Round(e.ChangedRange.End));

                SetSurface();

            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }
        }

        /// <summary>
        /// The rotation bar sets the Z window in percent of the largest cell count.
        /// </summary>
        private void rangeRotation_RangeValueChanged(object sender, RangeChangedEventArgs e)
        {
            try
            {
                if (m_set)
                    return;

                m_cutZ = new DisplayRange(
                    (int)Math.Round(e.ChangedRange.Start),
                    (int)Math.Round(e.ChangedRange.End));

                SetSurface();

            }
            catch (Exception ex)
            {
                Central.Instance.ErrorHandler().ReportError(ex);
            }
        }

        #region IDisposable Support

        /// <summary>
        /// Also removes the static BaseColors handler, because a static event would otherwise keep
        /// this control alive.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                BaseColors.PropertyChanged -= BaseColors_PropertyChanged;
            }
            base.Dispose(disposing);
        }

        #endregion

    }
}
