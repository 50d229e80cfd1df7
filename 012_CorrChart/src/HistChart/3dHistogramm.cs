// using Drawing;
// using Render;
using Evdavik;
using Evdavik.Aggr;
using static Evdavik.Aggr.PositionList;
using Evdavik.Basics;
// using Evdavik.Drawing;
using Evdavik.DropZone;
using Evdavik.DropZone.Results;
// using Evdavik.DropZone.Risiken;
using Evdavik.Documents;
// using Evdavik.Find;
using Evdavik.Formatting;
// using Evdavik.SimBody;
using Evdavik.Sim;
// using Evdavik.Main;
// using Evdavik.UI;
using Evdavik.Nodes;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;

namespace HistChart
{
    /// <summary>
    /// Connects the 3D histogram control to the document: control() creates the control on first
    /// use, and ToForm gathers the findings, the labels and the year-end date and hands them to it.
    /// </summary>
    [NodeAttribute("Histogram3D", "Histogram3D")]
    public class Histogram3DNode:FormNode
    {
        /// <summary>
        /// Set only by control(). GetCopyDataObject and ToForm use it without a null check, so
        /// control() has to run before either of them.
        /// </summary>
        Histogram3DControl form;
        
		public override Control control() {
            return form ?? (form = new Histogram3DControl());
        }
        public override bool Copyable()
        {
            return true;
        }
        public override DataObject GetCopyDataObject()
        {
            return form.GetCopyDataObject();
        }
        public override void ToForm() {
            var r = DefaultResultLabel.Create(m_document);
            // Only quantile-manager entries flagged Histogram are offered, each paired with its
            // name and a label formatted through the default result label.
            var rList = SimulationFrame.DefaultFrame.QuantilManager(m_document).List.Where(X => X.Histogram).Select(x => new DisplayPosition(x.Name, r.ResultPosition.PositionLabel(x.Name, FormatGrading.Label)));
            // First() throws when the document has no plan year-end, so ToForm needs at least one.
            var jahr = m_document.PlanJahresabschluesse().First().enddate;
            form.SetData(m_document.Get(SimResult.Findings), jahr, r, m_document.UserSettings(), rList.ToList());
        }
    }

    public class Histogram3DDataService
    {
        private readonly IROFindings m_sim;

        public string Position { get; set; }
        public int Alternative { get; set; }

        public Histogram3DDataService(IROFindings sim)
        {
            this.m_sim = sim;
        }
	    
	    /// <summary>
	    /// Levels are built symmetric around the middle. With n95 = 0.95 and n99 = 0.99 they are
	    /// 0.01, 0.05, 0.95 and 0.99; when n99 equals n95 only 0.05 and 0.95 remain. The result is
	    /// null when no period was read or the first histogram has zero cluster width.
	    /// </summary>
	    public Histogram3DData CreateData(double n95, double n99)
		{
            var histrecords = new List<histogram>();
		    var quantil_werte = new List<double[]>();
			var niveaus = new List<double>();
		    if (n99 != n95) {
                niveaus.Add(1 - n99);
		    }
            niveaus.Add(1 - n95);
            niveaus.Add(n95);
		    if (n99 != n95) {
                niveaus.Add(n99);
		    }
		    var mw = new List<double>();
            // A negative Alternative reads nothing, so CreateData then returns null.
            if (Alternative >= 0) {
		        var sim = m_sim;
		        for (int period = 0; period < sim.MaxPeriods; period++)
		        {
		            var w = (Evdavik.DropZone.Summary)sim.Result[Position, period, Alternative | 0x40000000];
		            var hist = w?.Histogram2;
		            // Reading stops at the first period without a histogram. The three lists
		            // therefore cover periods 0 to k-1 with no gaps and grow together.
		            if(hist == null) break;
		            histrecords.Add(hist);
					mw.Add(w.mw);
                    var quantiles = new double[niveaus.Count];
                    for (int i = 0; i < niveaus.Count; i++) {
		                quantiles[i] = w.Quantilwert(niveaus[i]);
		            }
		            // When the summary reports ReverseNiveau, the row is flipped end to end. With
		            // four levels, the value computed for 1 - n99 then ends up in the last slot.
		            if (w.ReverseNiveau) {
		                Array.Reverse(quantiles);
		            }
		            quantil_werte.Add(quantiles);
		        }
            }
		    if (histrecords.Count == 0) {
		        return null;
		    }
		    var o = new Histogram3DData(m_sim.Loops, histrecords);
		    // Frequence stays null when the first period's cluster width is zero, because the
		    // constructor returns early in that case.
		    if (o.Frequence == null) {
		        return null;
		    }

		    o.Quantile = new QuantilOverTime(quantil_werte.ToArray(), niveaus.ToArray(), mw.ToArray());
		    return o;
		}
    }

    public class Histogram3DData
    {
        private histogram[] m_periods;

        public int[,] Frequence { get; }
        public VectorScale Scale { get; }
        public int LengthX => HistogramCreationService.cluster_number;
        public int LengthY => m_periods.Length;

        public QuantilOverTime Quantile { get; set; }

        public int Loops { get; }

        /// <summary>
        /// Expects at least one period, since m_periods[0] throws otherwise. It also needs a linear
        /// scale that every period shares. The grid is LengthX clusters by LengthY periods.
        /// </summary>
        public Histogram3DData(int loops, IEnumerable<histogram> histogramperperiod) {
            m_periods = histogramperperiod.ToArray();
            Loops = loops;
            var scale = m_periods[0].Scale;
            if(scale.Style != HistogramStyle.Linear) 
                throw new NotSupportedException();
            if (scale.ClusterWidth == 0) {
                return;
            }

            for (int i = 1; i < m_periods.Length; i++) {
                if (!(m_periods[i].Scale.Equals(scale))) {
                    throw new InvalidOperationException();
                }
            }

            Frequence = new int[LengthX, LengthY];
            for (int pi = 0; pi < LengthY; pi++) {
                var p = m_periods[pi];
                if (p.cluster != null) {
                    for (int i = 0; i < p.cluster.Length; i++) {
                        // The bin index comes from the cluster's lower limit: with Minimum 0 and
                        // ClusterWidth 10, a lower limit of 25 gives bin 2. One bin below the
                        // range (-1) is folded into bin 0, and index LengthX is folded into the
                        // last bin; anything further out throws.
                        int j = (int) Math.Floor((p.cluster[i].lowerlimit - scale.Minimum) / scale.ClusterWidth);
                        if (j < 0) {
                            if (j != -1) {
                                throw new InvalidOperationException();
                            }
                            Frequence[0, pi] += p.cluster[i].absolute;
                        } else if (j >= LengthX) {
                            if (j > LengthX) {
                                throw new InvalidOperationException();
                            }
                            Frequence[LengthX - 1, pi] += p.cluster[i].absolute;
                        } else {
                            Frequence[j, pi] += p.cluster[i].absolute;
                        }
                    }
                }
            }
            // Scale and MaxValue are set only here, so they keep their defaults when the cluster
            // width is zero.
            Scale =new VectorScale(scale.Minimum, scale.Maximum, LengthX);
            ComputeMax();
        }
        public int MaxValue { get; private set; }

        private void ComputeMax() {
            // If the grid has no cells, MaxValue stays at int.MinValue.
            var m = int.MinValue;
            for (int x = 0; x < LengthX; x++) {
                for (int y = 0; y < LengthY; y++) {
                    if (Frequence[x, y] > m) {
                        m = Frequence[x, y];
                    }
                }
            }
            MaxValue = m;
        }
    }

    /// <summary>
    /// Holds per-period quantile rows. values[period][level] lines up with niveaus[level], except
    /// for rows flipped for ReverseNiveau, and mw has one entry per period.
    /// </summary>
    public class QuantilOverTime {
        public double[][] values { get; }
        public double[] niveaus { get; }
        public double[] mw { get; }

        public QuantilOverTime(double[][] values, double[] niveaus, double[] mw) {
            this.values = values;
            this.niveaus = niveaus;
            this.mw = mw;
        }
    }
}
