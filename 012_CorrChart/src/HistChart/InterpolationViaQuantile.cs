/*
 * Builds a histogram surface with five sub-steps along Y per grid step. Between neighbouring Y
 * steps it draws values along paths that link matching quantiles. Interpolation first finds, for
 * each Y index, the X cluster at which each percentile of its column's total is reached. It then
 * fills the point grid so that the clamped, normalized cell value sits on the last sub-step of
 * each block. Finally Interpolate walks matching percentiles of neighbouring Y steps and
 * InterpolateQuantil sets Z linearly on the four sub-steps between them. The result array and its
 * offsets are shared fields set by Interpolation, so the helper methods are valid only during that
 * call.
 */
using System;
using Evdavik;
using static Plot3D.Graph3D;

namespace HistChart
{
    public class InterpolationViaQuantile
    {
        /// <summary>
        /// Indexed by [Y index, percentile]. Each entry is the X cluster at which the running total
        /// of that Y column first reaches that percentile.
        /// </summary>
        Int<BeforeCut>[,] QuantilePerPeriod;
        cPoint3D[,] result;
        /// <summary>
        /// The offsets turn absolute indexes into result slots: ResultXOffset is the X window
        /// minimum, and ResultYOffset is the Y window minimum times 5.
        /// </summary>
        int ResultXOffset;
        int ResultYOffset;
        readonly Histogram3DData m_data;

        public InterpolationViaQuantile(Histogram3DData data)
        {
            m_data = data;
        }

        /// <summary>
        /// Fetches the point for absolute cluster x and absolute sub-step column y.
        /// </summary>
        cPoint3D Result(Int<BeforeCut> x, int y)
        {
            return result[x.Index - ResultXOffset, y - ResultYOffset];
        }

        /// <summary>
        /// Returns a grid of (X window width) × (5 × Y window width) points. Y coordinates go up by
        /// 0.2 from the Y window minimum, so a minimum of 2 gives 2.0, 2.2, 2.4, and so on.
        /// </summary>
        internal cPoint3D[,] Interpolation(double loops, Histogram3DControl.DisplayRange m_cutX, Histogram3DControl.DisplayRange m_cutY, Histogram3DControl.ValueRange cutZAt)
        {
            // This runs over the whole frequency table, not just the window, so percentile paths
            // can start or end outside it.
            QuantilPerCluster(m_data.Frequence, 100);

            cPoint3D[,] result = new cPoint3D[m_cutX.Width, m_cutY.Width * 5];
            this.result = result;
            ResultXOffset = m_cutX.Minimum;
            // Sub-step column c belongs to absolute Y index c / 5 + m_cutY.Minimum.
            ResultYOffset = m_cutY.Minimum * 5; ;

            int[,] freqc = m_data.Frequence;

            for (int x = m_cutX.Minimum; x < m_cutX.Maximum; x++)
            {
                double sx = m_data.Scale.IndexToValue(x);
                int i = 0;
                // The first Y step has no earlier step to interpolate from, so all five of its
                // sub-steps take its own cell value.
                double sy0 = m_cutY.Minimum;
                {
                    int y = m_cutY.Minimum;
                    double z = cutZAt.CutValue(freqc[x, y]) / loops;
                    for(int k=0;k<5;k++)
                    {
                        result[x - m_cutX.Minimum, i] = new cPoint3D(sx, sy0 + i * (1.0 / 5), z);
                        i++;
                    }

                    // For each later Y step, the four leading sub-steps start at Z = 0 and only
                    // the last one takes the cell value. Interpolate later fills some of the
                    // leading ones.
                    y++;
                    for (; y < m_cutY.Maximum; y++)
                    {
                        for (int k = 0; k < 5; k++)
                        {
                            result[x - m_cutX.Minimum, i] = new cPoint3D(sx, sy0 + i * (1.0 / 5), 0);
                            i++;
                        }

                        // With a Y minimum of 0, step 1 puts its value in column 9, which is the
                        // (p + 1) × 5 − 1 column used by Interpolate.
                        result[x - m_cutX.Minimum, i - 1].md_Z = cutZAt.CutValue(freqc[x, y]) / loops;
                    }
                }
            }

            // Each pair of neighbouring Y steps inside the window is linked. This must run after
            // all end-of-block values are set, because InterpolateQuantil reads them.
            for (int i = m_cutY.Minimum + 1; i < m_cutY.Maximum; i++)
            {
                Interpolate(i - 1, i);
            }

            return result;
        }

        /// <summary>
        /// Splits each Y column's total count into NumQuantile equal shares and records the first
        /// cluster at which the running total reaches each share.
        /// </summary>
        private void QuantilPerCluster(int[,] frequency, int NumQuantile)
        {
            int nx = frequency.GetLength(0);
            int ny = frequency.GetLength(1);
            QuantilePerPeriod = new Int<BeforeCut>[ny, NumQuantile];

            for (int iPeriod = 0; iPeriod < ny; iPeriod++)
            {
                int sum = 0;
                for (int icluster = 0; icluster < nx; icluster++)
                {
                    sum += frequency[icluster, iPeriod];
                }

                // Example: a column total of 200 with 100 percentiles gives a share of 2. A first
                // cluster holding 5 brings the running total to 5, floor(5 / 2) = 2, so
                // percentiles 0 to 2 all point to cluster 0.
                double min_part_in_quantile = (double)sum / (double)NumQuantile;

                // Vorlauf
                int isum = 0;
                int iquantile = -1;
                for (int icluster = 0; icluster < nx; icluster++)
                {
                    isum += frequency[icluster, iPeriod];
                    int new_quantile = (int)Math.Floor(isum / min_part_in_quantile);
                    // When the running total reaches the full sum, the result would be
                    // NumQuantile, which is outside the array, so it is capped at the last
                    // percentile.
                    if (new_quantile >= NumQuantile)
                        new_quantile = NumQuantile - 1;

                    // Every percentile passed at this cluster is filled, so one heavy cluster can
                    // cover several percentiles in a row.
                    if (new_quantile > iquantile)
                    {
                        for (int ir = iquantile + 1; ir <= new_quantile; ir++)
                            QuantilePerPeriod[iPeriod, ir] = new Int<BeforeCut>(icluster);

                        iquantile = new_quantile;
                    }

                }
            }
        }

        /// <summary>
        /// For each percentile, takes the cluster in the earlier and the later Y step and
        /// interpolates between the end-of-block columns of those two steps. A pair that equals the
        /// one just handled is skipped, so runs of percentiles in the same clusters are drawn only
        /// once.
        /// </summary>
        private void Interpolate(int fromperiod, int toperiod)
        {
            Int<BeforeCut> fromcluster = Int<BeforeCut>.Invalid;
            Int<BeforeCut> tocluster = Int<BeforeCut>.Invalid;
            // The last sub-step column of each step, before the Y offset is taken off inside
            // Result.
            int fromp = (fromperiod + 1) * 5 - 1;
            int top = (toperiod + 1) * 5 - 1;
            for (int i = 0; i < QuantilePerPeriod.GetLength(1); i++)
            {
                Int<BeforeCut> ffc = QuantilePerPeriod[fromperiod, i];
                Int<BeforeCut> ftc = QuantilePerPeriod[toperiod, i];
                // Both clusters, whichever is lower, must lie inside the X window, so every
                // cluster between them has a slot in result.
                if (ffc != fromcluster || ftc != tocluster)
                {
                    if (ffc.Index < ftc.Index)
                    {
                        if (ffc.Index >= ResultXOffset && ftc.Index < result.GetLength(0) + ResultXOffset)
                        {
                            InterpolateQuantil(fromp, top, ffc, ftc);
                        }
                    }
                    else
                    {
                        if (ftc.Index >= ResultXOffset && ffc.Index < result.GetLength(0) + ResultXOffset)
                        {
                            InterpolateQuantil(fromp, top, ffc, ftc);
                        }

                    }
                    tocluster = ftc;
                    fromcluster = ffc;
                }

            }
        }

        /// <summary>
        /// Moves from fromcluster to tocluster over five sub-steps and sets Z linearly between the
        /// two end values. Example: cluster 10 with Z 0.02 to cluster 20 with Z 0.04 writes 0.024,
        /// 0.028, 0.032 and 0.036 at clusters 12, 14, 16 and 18 in the four columns that follow
        /// fromperiod.
        /// </summary>
        private void InterpolateQuantil(int fromperiod, int toperiod, Int<BeforeCut> fromcluster, Int<BeforeCut> tocluster)
        {

            // Cluster step per sub-step. It is a double, so a gap that is not a multiple of 5 gets
            // rounded at each step.
            double dcx = (tocluster.Index - fromcluster.Index) / 5.0;
            double dcs = fromcluster.Index;
            double dfr = Result(fromcluster, fromperiod).md_Z;
            double dv = (Result(tocluster, toperiod).md_Z - dfr) / 5;
            for (int i = 1; i < 5; i++)
            {
                // dcs and dfr are advanced in place, so each pass of the loop moves one step
                // further along the path.
                Int<BeforeCut> dcsn = new Int<BeforeCut>((int)Math.Round(dcs += dcx));
                Result(dcsn, fromperiod + i).md_Z = (dfr += dv);
            }
        }


    }
}
