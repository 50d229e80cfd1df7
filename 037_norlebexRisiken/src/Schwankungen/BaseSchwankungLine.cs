/*
 * Base for a table row that edits one uncertainty entry (Normal, Begrenzung, A1) and shows what an
 * autoregressive simulation of it yields. Setting Unsicherheiten copies the current values into
 * whichever edit boxes exist. Each validated handler writes valid input back and calls
 * UpdateAbsolutwerte, which runs a new simulation and fills the labels and the two charts.
 * Subclasses supply the base value, the per-period base values and the number of periods to
 * simulate.
 */
namespace norlebex.Risiken.Schwankungen
{
    using Evdavik.Aggr;
    using Evdavik.BaseCtrl;
    using Evdavik.DropZone;
    using Evdavik.Formatting;
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;
    using Telerik.WinControls.UI;

    [DebuggerDisplay("{m_title.Text}")]
    internal abstract class BaseSchwankungLine : BasicLine, IBasiswerte
    {
        protected Label m_title;

        protected Label m_basis;

        protected Label m_absolut;

        protected Label m_mwdiff;

        protected DoubleBox m_begrenzung;

        protected DoubleBox m_a1;

        protected PictureBox m_pictureRel;

        protected PictureBox m_pictureAbs;

        protected INumberFormat<double> m_formatstring;

        protected DateTime m_startyear;

        private IPlanungsunsicherheitenPerNameAndPeriod m_unsicherheit;

        protected DoubleBox m_normal;

        /// <summary>
        /// Forwards to the protected abstract method, so the row can hand itself to CreateImage as
        /// the source of base values.
        /// </summary>
        double IBasiswerte.GetBaseValue(int period) => this.GetBaseValue(period);

        protected BaseSchwankungLine(TableLayoutPanel panel) : base(panel)
        {
        }

        protected abstract double BaseValue { get; }

        protected abstract double GetBaseValue(int period);

        public virtual IPlanungsunsicherheitenPerNameAndPeriod Unsicherheiten
        {
            get { return m_unsicherheit; }
            // Boxes that are null are skipped, but if any box exists the value must not be null,
            // because Current is read from it.
            set
            {
                m_unsicherheit = value;
                if (m_normal != null)
                    m_normal.SetDoubleValue(m_unsicherheit.Current.Normal);

                if (m_begrenzung != null)
                    m_begrenzung.SetDoubleValue(m_unsicherheit.Current.Begrenzung);

                if (m_a1 != null)
                    m_a1.SetDoubleValue(m_unsicherheit.Current.EnsureAR.A1);
            }
        }

        protected abstract int PeriodsToShow { get; }

        private ARProcessSimulation m_arp;

        public void UpdateAbsolutwerte()
        {
            // Any failure in formatting or simulation is written to the debug output, leaving the
            // labels and charts from the last successful run.
            try
            {
                if (m_basis!=null)
                    m_basis.Text = m_formatstring.Format(BaseValue,false);

                // A fresh simulation is built on every call. m_arp is replaced before Run, so a
                // failed run leaves it null.
                m_arp = new ARProcessSimulation(this.PeriodsToShow, false);
                m_arp.SetPU(Unsicherheiten);
                m_arp.Run();

                Evdavik.DropZone.Summary result = m_arp.Result(Unsicherheiten.CurrentPeriod);
                // The mean absolute deviation is relative and is scaled by the base value, e.g.
                // mabw 0.05 with base 2000 shows 100.
                m_absolut.Text = m_formatstring.Format(result.mabw * BaseValue,false);
                double diff = 0;
                // Means within 0.003 of 1.0 show as zero, e.g. mw 1.002 gives 0, while mw 1.01
                // with base 500 gives 5.
                if (Math.Abs(result.mw - 1.0) > 0.003)
                    diff = (result.mw - 1.0) * BaseValue;
                m_mwdiff.Text = m_formatstring.Format(teldarel.common.numberformat.RoundMantissa(diff,3),false);

                m_pictureRel.SizeMode = PictureBoxSizeMode.Zoom;
                m_pictureAbs.SizeMode = PictureBoxSizeMode.Zoom;
                // The first chart gets no base-value source; the second gets this row.
                m_pictureRel.Image = m_arp.CreateImage(null);
                m_pictureAbs.Image = m_arp.CreateImage(this);
            }
            catch (Exception ex)
            {
                m_arp = null;
                Debug.WriteLine(ex);
            }
            
        }

        public Image CreateBigImage(IBasiswerte basis)
        {
            // Returns null until UpdateAbsolutwerte has created a simulation, or after a failed run.
            return m_arp?.CreateBigImage(m_startyear, basis);
        }

        protected void OnNormalValidated(object sender, EventArgs e)
        {
            // Only readable input is stored, but the simulation reruns either way.
            if (m_normal.GetDoubleValue(out double? dbl))
                m_unsicherheit.Current.Normal = dbl;
            this.UpdateAbsolutwerte();
        }

        protected void OnBegrenzungValidated(object sender, EventArgs e)
        {
            if (m_begrenzung.GetDoubleValue(out double? dbl))
                m_unsicherheit.Current.Begrenzung = dbl;
            this.UpdateAbsolutwerte();
        }

        protected void OnA1Validated(object sender, EventArgs e)
        {
            // A1 is read as a non-nullable double, unlike Normal and Begrenzung.
            if (m_a1.GetDoubleValue(out double dbl))
                m_unsicherheit.Current.EnsureAR.A1 = dbl;
            this.UpdateAbsolutwerte();
        }

    }
}
