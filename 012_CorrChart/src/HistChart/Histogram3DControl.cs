/*
 * Shows a 3D histogram of simulated outcomes for one selected position and alternative: the X axis
 * holds value buckets, Y holds periods and Z holds relative frequency. SetData fills the
 * alternative box and position tree, then UpdateCharts asks Histogram3DDataService for data,
 * resets the three range track bars and calls SetSurface. SetSurface turns the frequency grid into
 * surface points and lays quantile and mean lines over them as membranes. The range handlers
 * narrow the X, Y or Z cut and redraw through SetSurface. The m_set flag mutes the selection
 * handlers while controls are filled programmatically, and settings persist the selection and view
 * angles under the "Corr3D." prefix.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Aggr;
using static Evdavik.Aggr.PositionList;
using Evdavik.Framework.Simulation;
using Evdavik.Sim;
using Evdavik.Framework;
using norlebex.Risiken;
using Telerik.WinControls.UI;
using Plot3D;
using System.Data;
using System.Globalization;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Properties;
using Evdavik;
using Evdavik.Aggr.TreeHelper;
using Evdavik.Algebra;
using Evdavik.Algebra.Attributes;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
using evdavikColors = Evdavik.BaseCtrl.BaseColors;
using ServicesCentral = Evdavik.Services._CentralServices;
using ServicesFramework = Evdavik.Services._Framework;

namespace HistChart
{
  public partial class Histogram3DControl : Evdavik.BaseCtrl.BaseControl
  {
    private System.ComponentModel.IContainer components;
    private IROFindings m_sim = null;
    /// <summary>
    /// While true, the selection and range handlers return at once, so programmatic filling neither
    /// triggers a redraw nor overwrites stored settings.
    /// </summary>
    private bool m_set = false;
    /// <summary>
    /// Z cut in percent of the largest frequency (0..100), while the X and Y cuts are bucket and
    /// period indices.
    /// </summary>
    private DisplayRange m_cutZ;
    private DisplayRange m_cutX;
    private DisplayRange m_cutY;
    private string m_ergebnis1;
    /// <summary>
    /// A value of -1 means there is no override, and Alternative1 falls back to the combo box
    /// selection.
    /// </summary>
    private int m_alernative1 = -1;
    #region Variablendeklaration
    
    private ResultLabel m_namer;
    private readonly TreeEditorElement m_tree1;
    internal TableLayoutPanel TableLayoutPanel1;
    internal ComboBox BoxAlternative1;
    internal Label LabelAlternative1;
    internal Label Label1;
    private TrackBar trackRotation;
    private TrackBar trackInclination;
    private Label label3;
    private Plot3D.Graph3D graph3D1;
    private TrackBar trackElevation;
    private RadDropDownButton radDropDownButton1;
    private RadTrackBar rangeZ;
    private RadTrackBar rangeX;
    private RadTrackBar rangeY;
    private Label lblMessage;
    private RadLabel radLabel1;
    private RadLabel radLabel2;
    private RadLabel radLabel3;
    private RadLabel radLabel4;
    private Label label2;
    private teldarel.common.NumberFormatFormatter m_formatter;
    private Histogram3DData m_data;

    #endregion
    #region Interpolation spezifikation
    /// <summary>
    /// Below this many visible periods, SetSurface switches to the interpolated surface.
    /// </summary>
    internal const int interpolationiflessthen = 30;
    /// <summary>
    /// Each period is expanded into this many points spaced interpolationwidth apart, so five
    /// points at 0.2 span exactly one period.
    /// </summary>
    internal const int interpolationpoints = 5;
    internal const double interpolationwidth = 0.2;
    #endregion
    private UserSettings m_settings;

    public Histogram3DControl() : base()
    {
      this.InitializeComponent();
      PositionTreeHelper helper = new PositionTreeHelper(null,
          (x) => true);  // x is PropertyValueTemplate
      m_tree1 = new TreeEditorElement(radDropDownButton1);
      InitializeTree(m_tree1, helper);

      // m_formatter is also the graph's format provider, so the "X" and "Z" formats registered
      // later in Graph3D1_FormatAxisInterval take effect on the axis labels.
      this.graph3D1.FormatProvider = m_formatter = new teldarel.common.NumberFormatFormatter(System.Globalization.NumberFormatInfo.CurrentInfo);

      try
      {
        // Raised for the whole setup so that handlers fired by these property changes do nothing.
        m_set = true;
        trackElevation.BackColor = evdavikColors.Background;
        trackRotation.BackColor = evdavikColors.Background;
        trackInclination.BackColor = evdavikColors.Background;
        
        this.rangeX.BackColor = Color.Transparent;
        this.rangeY.BackColor = Color.Transparent;
        this.rangeZ.BackColor = Color.Transparent;

        // The event is raised by the type itself rather than an instance, so Dispose must detach
        // this handler again.
        evdavikColors.PropertyChanged += BaseColors_PropertyChanged;

        this.graph3D1.AssignTrackBars(this.trackInclination, this.trackElevation, this.trackRotation);
        Color[] schema = Plot3D.ColorSchema.GetSchema(Plot3D.ColorSchema.eSchema.Rainbow2);
        this.graph3D1.ColorScheme = new Plot3D.ColorSchemeTools(schema, 3f);
        this.graph3D1.Raster = Plot3D.Graph3D.eRaster.Labels;

        this.graph3D1.FormatAxisInterval += Graph3D1_FormatAxisInterval;
        this.graph3D1.AxisLabel += Graph3D1_AxisLabel;

        this.graph3D1.PolygonLineColor = Color.Transparent;

        radDropDownButton1.Text = string.Empty;
        radDropDownButton1.TextChanged += RadDropDownButton1_TextChanged;

        this.rangeY.LabelFormatting += RangeY_LabelFormatting;
        this.rangeZ.LabelFormatting += RangeZ_LabelFormatting;

        this.rangeY.LargeTickFrequency = 4;
        this.rangeY.SmallTickFrequency = 1;
      }
      finally
      {
        m_set = false;
      }
    }

    private void RangeZ_LabelFormatting(object sender, LabelFormattingEventArgs e)
    {
      // The track bar label is a percentage of the largest count. With MaxValue 400, Loops 1000
      // and a label of "50", this gives 400*50/100/1000 = 0.2, shown as "20.0%".
      if (!string.IsNullOrEmpty(e.LabelElement.Text) && m_data != null &&
          int.TryParse(e.LabelElement.Text, out int num))
      {
        double vorig = m_data.MaxValue * num / 100.0 / m_data.Loops;
        e.LabelElement.Text = $"{vorig:0.0%}";     // auf 0% bis 100% umrechnen
      }
    }
    private void RangeY_LabelFormatting(object sender, LabelFormattingEventArgs e)
    {
      // Y track bar ticks are period indices, so each one is shown as its period name.
      if (m_namer != null && int.TryParse(e.LabelElement.Text, out int idx))
      {
        e.LabelElement.Text = m_namer.Period.NumberToName(idx, FormatGrading.Full);
      }
    }

    private void Graph3D1_FormatAxisInterval(Graph3D.AxisIntervalParam param)
    {
      // This is the number of decimal places the step needs. An interval of 0.005 has log10 of
      // about -2.3, floor -3, so stellen is 3.
      int stellen = -(int)Math.Floor(Math.Log10(param.Interval));
      INumberFormat<double> fo = null;
      switch(param.Axis)
      {
        case Plot3D.Graph3D.eCoord.X:
        {
          fo = m_namer.ResultPosition.PositionFormatter(Ergebnis1, FormatGrading.Full);
          m_formatter.SetFormat("X", fo);
          this.graph3D1.SetAxisLabelFormat(param.Axis, "X");
          break;
        }
        case Plot3D.Graph3D.eCoord.Z:
        {
          // Steps above one percent need no decimals. Smaller steps get stellen - 2 digits on a
          // value scaled by exponent -2, so 0.005 is shown with one decimal.
          if (param.Interval > 0.01)
          {
            fo = teldarel.common.currency.percentnodigit;
          }
          else
          {
            fo = new teldarel.common.currency() { digits = stellen - 2, exponent = -2, text = "%", name = "percenttwodigits" };
          }
          m_formatter.SetFormat("Z", fo);
          this.graph3D1.SetAxisLabelFormat(param.Axis, "Z");
          break;
        }
      }
    }
    private string Graph3D1_AxisLabel(double d_Label, Plot3D.Graph3D.eCoord axis)
    {
      if (axis == Plot3D.Graph3D.eCoord.Y)
      {
        // Y values are period indices and are cast to int before naming. Any other axis gets null.
        return m_namer.Period.NumberToName((int)d_Label, FormatGrading.Full);
      }
      return null;
    }

    private static void InitializeTree(TreeEditorElement te1, PositionTreeHelper pth)
    {
      te1.Helper = pth;
      // A placeholder node is added so the tree is not empty before SetData supplies real
      // positions.
      te1.TreeView.Nodes.Add("(keine)");
      te1.Initialize();
    }

    private void RadDropDownButton1_TextChanged(object sender, EventArgs e)
    {
      if (m_set) return;
      this.UpdateCharts();
      // The selection is saved only for user changes; during SetData, m_set returns before this
      // line.
      m_settings?.SetValue(Prefix + "Ergebnis1", this.Ergebnis1);
    }

    private void SetSurface()
    {
      // Nothing has been loaded yet, or UpdateCharts is in the middle of a reset.
      if (m_data == null) return;

      double loops = m_data.Loops;
      // Turns the percent Z cut into absolute counts. Each frequency is clamped to this range
      // before it is divided by loops.
      var cutZAt = m_cutZ.ApplyActualRange(0, m_data.MaxValue);
      
      Graph3D.cPoint3D[,] elements;
      // Short period ranges are interpolated so the surface is not coarse along the time axis.
      bool interpolate = m_cutY.Width < interpolationiflessthen;
      if (!interpolate)
      {
        // Grid indices are made relative to the cut minimums. Each point has the bucket value on
        // X, the period index on Y and the clamped count divided by loops on Z.
        elements = new Graph3D.cPoint3D[m_cutX.Width, m_cutY.Width];
        int[,] Z = m_data.Frequence;
        for (int idx = m_cutX.Minimum; idx < m_cutX.Maximum; ++idx)
        {
          for (int idy = m_cutY.Minimum; idy < m_cutY.Maximum; ++idy)
          {
            elements[idx - m_cutX.Minimum, idy - m_cutY.Minimum] = new Graph3D.cPoint3D(m_data.Scale.IndexToValue(idx), idy, cutZAt.CutValue(Z[idx, idy]) / loops);
          }
        }
      }
      else
      {
        var interpol = new InterpolationViaQuantile(m_data);
        elements = interpol.Interpolation(loops, m_cutX, m_cutY, cutZAt);
      }
      this.graph3D1.AxisX_Legend = radDropDownButton1.Text + " " + BoxAlternative1.Text;
      this.graph3D1.AxisY_Legend = "Zeit";
      this.graph3D1.AxisZ_Legend = "rel. Häufigkeit";
      {
        // Q is indexed [period][level]. Each quantile level yields one green membrane, and the
        // mean yields a yellow one.
        double[][] Q = m_data.Quantile.values;
        var membranes = new List<Membrane>();
        var extraline = new List<PolygonSurfaceLine>();
        for (int n = 0; n < m_data.Quantile.niveaus.Length; n++)
        {
          if (interpolate)
          {
            membranes.Add(new Membrane()
            {
              polygon = CreateMembraneInterpolated((x) => Q[x][n], extraline, elements),
              baseColor = Color.Green
            });
          }
          else
          {
            membranes.Add(new Membrane()
            {
              polygon = CreateMembrane((x) => Q[x][n], extraline, elements),
              baseColor = Color.Green
            });
          }
        }

        if (interpolate)
        {
          membranes.Add(new Membrane()
          {
            polygon = CreateMembraneInterpolated((x) => m_data.Quantile.mw[x], extraline, elements),
            baseColor = Color.Yellow
          });
        }
        else
        {
          membranes.Add(new Membrane()
          {
            polygon = CreateMembrane((x) => m_data.Quantile.mw[x], extraline, elements),
            baseColor = Color.Yellow
          });
        }
        // Each membrane call also appended its red polyline to extraline, so the membranes and the
        // surface lines stay in the same order.
        this.graph3D1.SetMembranes(membranes.ToArray());

        this.graph3D1.SetSurfacePoints(elements, Graph3D.eNormalize.Separate, extraline.ToArray());

      }
    }

    /// <summary>
    /// Gives one point per visible period at that period's value. Its Z is taken from the surface
    /// column nearest to it, so the membrane lies on the surface. The column indices collected on
    /// the way become a red line drawn on the surface.
    /// </summary>
    Graph3D.cPoint3D[] CreateMembrane(Func<int, double> sourcePerPeriod, List<PolygonSurfaceLine> eList, Graph3D.cPoint3D[,] i_Points3D)
    {
      List<int> idx = new List<int>();
      Graph3D.cPoint3D[] result = new Graph3D.cPoint3D[m_cutY.Width];
      for (int n = 0; n < m_cutY.Width; ++n)
      {
        // The period is absolute while n is relative to the Y cut. The nearest column y0 is an X
        // index into i_Points3D.
        double xP = sourcePerPeriod(n + m_cutY.Minimum);
        int y0 = NearestPoint(xP);
        idx.Add(y0);
        result[n] = new Graph3D.cPoint3D(xP, n + m_cutY.Minimum, i_Points3D[y0, n].md_Z);
      }
      eList.Add(new PolygonSurfaceLine(idx.ToArray(), new Pen(Color.Red, 4f)));
      return result;
    }

    /// <summary>
    /// Expands each visible period into interpolationpoints points, and reads i_Points3D[y0, n]
    /// with n up to m_cutY.Width*interpolationpoints - 1, so the grid needs that many entries in
    /// its second dimension.
    /// </summary>
    Graph3D.cPoint3D[] CreateMembraneInterpolated(Func<int, double> sourcePerPeriod, List<PolygonSurfaceLine> eList, Graph3D.cPoint3D[,] i_Points3D)
    {
      List<int> idx = new List<int>();
      Graph3D.cPoint3D[] result = new Graph3D.cPoint3D[m_cutY.Width*interpolationpoints];
      int n = 0;

      double xP = 0;
      double y = m_cutY.Minimum;
      // The first period gets a flat run. For values 10 then 20 from period 0, y 0.0 to 0.8 all
      // have x = 10.
      for (int i = 1; i <= interpolationpoints; ++i)
      {
        xP = sourcePerPeriod(m_cutY.Minimum);
        int y0 = NearestPoint(xP);
        idx.Add(y0);
        result[n] = new Graph3D.cPoint3D(xP, y + n * interpolationwidth, i_Points3D[y0, n].md_Z);
        ++n;
      }
      for (int c = 1; c < m_cutY.Width; ++c)
      {
        var xP_0 = xP;
        xP = sourcePerPeriod(c + m_cutY.Minimum);
        // Each following period steps linearly from the previous value. Continuing that example, y
        // 1.0 to 1.8 get x = 12, 14, 16, 18, 20, so the new value is reached on the block's last
        // point.
        var xP_r = (xP - xP_0) / interpolationpoints;
        for (int i = 1; i <= interpolationpoints; ++i)
        {
          double xP_i = xP_0 + i * xP_r;
          int y0 = NearestPoint(xP_i);
          idx.Add(y0);
          result[n] = new Graph3D.cPoint3D(xP_i, y + n * interpolationwidth, i_Points3D[y0, n].md_Z);
          ++n;
        }
      }
      eList.Add(new PolygonSurfaceLine(idx.ToArray(), new Pen(Color.Red, 4f)));
      return result;
    }


    /// <summary>
    /// Maps a value to the nearest column of the visible X range, clamped to 0..Width-1. If
    /// ValueToIndex gives 12.6 and Minimum is 10, the result is 3; with a Width of 3 it becomes 2.
    /// </summary>
    int NearestPoint(double x)
    {
      var idx = (int)Math.Round(this.m_data.Scale.ValueToIndex(x)) - m_cutX.Minimum;
      if (idx < 0)
      {
        return 0;  // Untergrenze
      }
      if (idx >= m_cutX.Width)
      {
        return m_cutX.Width - 1;  // Obergrenze
      }
      return idx;
    }

    /// <summary>
    /// Holds a surface line of column indices. Rank 1 is drawn dotted and any other rank solid, and
    /// Create returns null once QValid is false.
    /// </summary>
    private class PSL
    {
      public readonly int[] extraline;
      public int rank;
      public bool QValid = true;

      public PSL(int length, int rank)
      {
        this.extraline = new int[length];
        this.QValid = true;
        this.rank = rank;
      }

      public PolygonSurfaceLine Create()
      {
        if (this.QValid)
        {
          return new PolygonSurfaceLine(this.extraline, new Pen(Color.Red, 4f)
          {
            DashStyle = this.rank == 1 ? System.Drawing.Drawing2D.DashStyle.Dot : System.Drawing.Drawing2D.DashStyle.Solid
          });
        }
        else
          return null;
      }
    }



    /// <summary>
    /// A half-open range [Minimum, Maximum) taken from a track bar. It is used as indices for X and
    /// Y, and as percent for Z.
    /// </summary>
    internal struct DisplayRange
    {
      public readonly int Minimum;
      public readonly int Maximum;

      public static readonly DisplayRange FullRange = new DisplayRange(0, 100);

      public DisplayRange(int min, int max)
      {
        this.Minimum = min;
        this.Maximum = max;
        // An empty range is widened to one entry so grids never get zero width: (0,0) becomes
        // (0,1) and (5,5) becomes (4,5). Ranges with negative width are left as they are.
        if (this.Width == 0)
        {
          if (min == 0)
          {
            this.Maximum = 1;
          }
          else
          {
            this.Minimum = max - 1;
          }
        }
      }
      public int Width { get { return Maximum - Minimum; } }

      /// <summary>
      /// Scales the percent range onto the given absolute range using integer arithmetic. With
      /// 10..50 and absolute values 0..2000, the result is 200..1000.
      /// </summary>
      public ValueRange ApplyActualRange(int AbsoluteMinValue, int AbsoluteMaxValue)
      {
        int diffValue = AbsoluteMaxValue - AbsoluteMinValue;
        return new ValueRange(AbsoluteMinValue + Minimum * diffValue / 100, AbsoluteMinValue + Maximum * diffValue / 100);
      }

    }

    internal struct ValueRange
    {
      public readonly int Minimum;
      public readonly int Maximum;

      public ValueRange(int min, int max)
      {
        this.Minimum = min;
        this.Maximum = max;
      }

      /// <summary>
      /// Clamps a count into the range, so counts above the Z cut flatten at the top.
      /// </summary>
      public int CutValue(int value)
      {
        if (value < Minimum) return Minimum;
        if (value > Maximum) return Maximum;
        return value;
      }
    }


    private void BaseColors_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
    {
      this.trackElevation.BackColor = evdavikColors.Background;
      this.trackRotation.BackColor = evdavikColors.Background;
      this.trackInclination.BackColor = evdavikColors.Background;
    }

    private string Prefix { get { return "Corr3D."; } }

    /// <summary>
    /// Aufruf von außen:
    /// Daten übergeben, Steuerung initialisieren
    /// </summary>
    public void SetData(IROFindings sim, DateTime firstyear, ResultLabel namer, UserSettings settings, IEnumerable<DisplayPosition> positions)
    {
      this.m_sim = sim;
      // Both namer and settings are required, because labels and persistence use them without null
      // checks.
      this.m_namer = namer ?? throw new ArgumentNullException("HistogrammCompare.namer");
      this.m_settings = settings ?? throw new ArgumentNullException("HistogrammCompare.settings");

      m_set = true;
      try
      {
        // Fülle Box Alternative
        this.BoxAlternative1.Items.Clear();
        if (sim != null)
        {
          // At least one entry is added. With a single alternative, AlternativeName returns an
          // empty string, so the box shows one blank entry.
          for (int i = 0; i < Math.Max(1, sim.MaxAlternatives); ++i)
          {
            this.BoxAlternative1.Items.Add(AlternativeName(i));
          }
        }

        // Fülle Baume
        if (positions.Any())
        {
          var posTree1 = new PositionTreeHelper(positions, true);
          InitializeTree(m_tree1, posTree1);
          // Restores the last stored position, or uses the first position when none is stored.
          m_tree1.Selected = m_settings.GetValue(Prefix + "Ergebnis1", positions?.FirstOrDefault()?.Name);
          CBoxSelection.SetIndex(BoxAlternative1, m_settings.GetValue(Prefix + "Alternative1", 0));
        }
      }
      finally
      {
        m_set = false;
      }

      // The chart is drawn once after all controls are filled, and only after m_set is cleared.
      this.UpdateCharts();
    }

    /// <summary>
    /// Prunes the tree bottom-up. A child is removed when its own check fails. A node missing from
    /// enabled is marked ignored and survives only if it still has children, while an enabled node
    /// always stays.
    /// </summary>
    private bool CheckNodes(DisplayPosition dp, HashSet<string> enabled)
    {
      // Blätter ohne Daten zuerst entfernen
      foreach (var child in dp.Children.Where(x => !CheckNodes(x, enabled)).ToList())
      {
        dp.RemoveChildren(child);
      }
      if (!enabled.Contains(dp.Name))
      {
        dp.SetAttribute(PositionTags.IgnoreAttribute);
        return dp.Children.Any();  // Eltern nicht entfernen wenn Kinder vorhanden
      }
      else
        return true;  // bleibt
    }

    protected bool WithAlternatives { get { return m_sim != null && m_sim.MaxAlternatives > 1; } }
    protected string AlternativeName(int alternative)
    {
      if (!this.WithAlternatives)
        return string.Empty;
      else
        return m_namer.Alternative.NumberToName(alternative, FormatGrading.abbreviate);
    }

    public string Ergebnis1
    {
      get
      {
        // An explicitly set value takes precedence over the tree selection.
        return m_ergebnis1 ?? m_tree1.Selected;
      }
      set
      {
        m_ergebnis1 = value;
      }
    }
    public int Alternative1
    {
      get
      {
        if (m_alernative1 >= 0)
          return m_alernative1;
        else
          return this.BoxAlternative1.SelectedIndex;
      }
      set
      {
        m_alernative1 = value;
      }
    }

    protected void UpdateCharts()
    {
      // No result means nothing to plot, and the chart keeps its previous content.
      if (m_sim?.Result == null)
      {
        return;
      }

      try
      {
        if (this.Ergebnis1 == null)
          return;

        Histogram3DDataService service = new Histogram3DDataService(m_sim);
        service.Position = Ergebnis1;
        service.Alternative = this.Alternative1;
        var filter = ServicesFramework.NiveausRequested(Evdavik.Central.Instance);
        // Returns early on null data without touching the existing chart or cuts.
        var data = service.CreateData(filter["cockpit"], filter["secondary"]);

        if (data == null) return;

        // Cleared while the track bars are reset, so any SetSurface reached through their change
        // events stops at its null check, and Z labels skip the conversion.
        m_data = null;
        int lengthX = data.LengthX;
        int lengthY = data.LengthY;
        // A new dataset always starts with the full cut on all three axes.
        m_cutX = new DisplayRange(0, lengthX);
        m_cutY = new DisplayRange(0, lengthY);
        m_cutZ = DisplayRange.FullRange;
        // Setze z-Achse
        this.rangeZ.Minimum = 0;
        this.rangeZ.Maximum = 50;
        this.rangeZ.Maximum = 100;
        this.rangeZ.Ranges[0].Start = 0;
        this.rangeZ.Ranges[0].End = 100;
        // Setze y-Bereich
        this.rangeY.Minimum = 0;
        this.rangeY.Maximum = lengthY;
        this.rangeY.Ranges[0].Start = 0;
        this.rangeY.Ranges[0].End = lengthY;
        // Setze x-Bereich
        this.rangeX.Minimum = 0;
        this.rangeX.Maximum = lengthX;
        this.rangeX.Ranges[0].Start = 0;
        this.rangeX.Ranges[0].End = lengthX;

        m_data = data;
        // Exceptions are reported rather than rethrown, so a failed load leaves the control
        // usable.
        SetSurface();
      }
      catch (Exception ex)
      {
        ServicesCentral.ErrorHandler(Central.Instance).ReportError(ex);
      }
    }

    private void comboBoxChartType_SelectedIndexChanged(object sender, EventArgs e)
    {

    }

    public DataObject GetCopyDataObject()
    {
      DataObject data = new DataObject();
      // Copies the current rendering as a bitmap, for example for the clipboard.
      var image = this.graph3D1.GetScreenshot();
      data.SetData(DataFormats.Bitmap, image);
      return data;
    }

    private void BoxAlternative1_SelectedIndexChanged(object sender, EventArgs e)
    {
      try
      {
        if (m_set) return;
        this.UpdateCharts();
        // The index is saved only after the redraw has been attempted.
        m_settings?.SetValue(Prefix + "Alternative1", BoxAlternative1.SelectedIndex);
      }
      catch (Exception ex)
      {
        ServicesCentral.ErrorHandler(Central.Instance).ReportError(ex);
      }
    }

    private void trackElevation_ValueChanged(object sender, EventArgs e)
    {
      m_settings?.SetValue(Prefix + "Elevation", trackElevation.Value);
    }

    private void trackRotation_Validated(object sender, EventArgs e)
    {
      // The rotation is stored on Validated, while the other two angles are stored on every value
      // change.
      m_settings?.SetValue(Prefix + "Rotation", trackRotation.Value);
    }

    private void trackInclination_ValueChanged(object sender, EventArgs e)
    {
      m_settings?.SetValue(Prefix + "Inclination", trackInclination.Value);
    }

    private void comboBox1_TextChanged(object sender, EventArgs e)
    {

    }

    private void rangeElevation_RangeValueChanged(object sender, RangeChangedEventArgs e)
    {
      try
      {
        if (m_set) return;
        // Track values are rounded to whole periods. This handler sets the Y cut.
        m_cutY = new DisplayRange((int)Math.Round(e.ChangedRange.Start), (int)Math.Round(e.ChangedRange.End));
        SetSurface();
      }
      catch (Exception ex)
      {
        ServicesCentral.ErrorHandler(Central.Instance).ReportError(ex);
      }
    }

    private void rangeInclination_RangeValueChanged(object sender, RangeChangedEventArgs e)
    {
      try
      {
        if (m_set) return;
        // This handler sets the X cut in bucket indices.
        m_cutX = new DisplayRange((int)Math.Round(e.ChangedRange.Start), (int)Math.Round(e.ChangedRange.End));
        SetSurface();
      }
      catch (Exception ex)
      {
        ServicesCentral.ErrorHandler(Central.Instance).ReportError(ex);
      }
    }

    private void rangeRotation_RangeValueChanged(object sender, RangeChangedEventArgs e)
    {
      try
      {
        if (m_set) return;
        // This handler sets the Z cut in percent.
        m_cutZ = new DisplayRange((int)Math.Round(e.ChangedRange.Start), (int)Math.Round(e.ChangedRange.End));
        SetSurface();
      }
      catch (Exception ex)
      {
        ServicesCentral.ErrorHandler(Central.Instance).ReportError(ex);
      }
    }

    /// <summary>
    /// Builds a step surface with two points per period, at idy and at idy + 0.999, both carrying
    /// the same Z, so each period appears as a flat plateau.
    /// </summary>
    Graph3D.cPoint3D[,] InterpolationMethodStufen(int loops, Histogram3DControl.ValueRange cutZAt)
    {
      Graph3D.cPoint3D[,] elements = new Graph3D.cPoint3D[m_cutX.Width, m_cutY.Width * 2];
      int[,] Z = m_data.Frequence;
      for (int idx = m_cutX.Minimum; idx < m_cutX.Maximum; ++idx)
      {
        int n = 0;
        for (int idy = m_cutY.Minimum; idy < m_cutY.Maximum; ++idy)
        {
          elements[idx - m_cutX.Minimum, n++] = new Graph3D.cPoint3D(m_data.Scale.IndexToValue(idx), idy, cutZAt.CutValue(Z[idx, idy]) / loops);
          elements[idx - m_cutX.Minimum, n++] = new Graph3D.cPoint3D(m_data.Scale.IndexToValue(idx), idy + 0.999, cutZAt.CutValue(Z[idx, idy]) / loops);
        }
      }
      return elements;
    }



    /// <summary>
    /// Linear interpolation along time with interpolationpoints points per period, each column
    /// handled separately. For Z values 0.1 then 0.3, the step is 0.04, which gives 0.14, 0.18,
    /// 0.22, 0.26 and 0.30.
    /// </summary>
    Graph3D.cPoint3D[,] InterpolationMethod1(double loops, Histogram3DControl.ValueRange cutZAt)
    {
      Graph3D.cPoint3D[,] elements = new Graph3D.cPoint3D[m_cutX.Width, m_cutY.Width * 5];
      int[,] Z = m_data.Frequence;
      for (int idx = m_cutX.Minimum; idx < m_cutX.Maximum; ++idx)
      {
        double x = m_data.Scale.IndexToValue(idx);
        int index = idx - m_cutX.Minimum;
        int idy = m_cutY.Minimum;
        int n = 0;
        double y = m_cutY.Minimum;
        double z_0 = cutZAt.CutValue(Z[idx, idy]) / loops;
        {
          // The first period is a flat run at its own Z value, because there is no earlier value
          // to interpolate from.
          for (int i = 0; i < interpolationpoints; ++i)
          {
            elements[index, n] = new Graph3D.cPoint3D(x, y + n * interpolationwidth, z_0);
            ++n;
          }
        }
        for (idy++; idy < m_cutY.Maximum; ++idy)
        {
          var z_r = cutZAt.CutValue(Z[idx, idy]) / loops;
          var z1 = (z_r - z_0) / interpolationpoints;
          for (int i = 0; i < interpolationpoints; ++i)
          {
            elements[index, n] = new Graph3D.cPoint3D(x, y + n * interpolationwidth, z_0 + (i + 1) * z1);
            ++n;
          }
          z_0 = z_r;
        }
      }
      return elements;
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
      {
        components.Dispose();
      }
      if (disposing)
      {
        // Detaching the handler stops the type-level event from holding a reference to this
        // control after disposal.
        evdavikColors.PropertyChanged -= BaseColors_PropertyChanged;
      }
      base.Dispose(disposing);
    }

  }
}
