/*
 * Counts how often each pair of grid bins occurs across two simulated vectors of equal length,
 * giving a 50×50 joint frequency table. The constructor fills the table, keeps both vectors'
 * scales for turning indexes into values, and records the sample count and the largest cell count.
 */
using System;
using Evdavik.DropZone.Results;

namespace CorrChart {
    public class CrossCorrelationData
    {
 
        /// <summary>
        /// Size of each grid axis. Each vector element, cut down to an int, must be a bin index
        /// from 0 to 49.
        /// </summary>
        public const int gridsteps = 50;

        #region Frequence

        public int[,] Frequence
        {
            get;
            private set;
        }
        public VectorScale Scale1
        {
            get;
            private set;
        }
        public VectorScale Scale2
        {
            get;
            private set;
        }
        public int Length
        {
            get
            {
                return gridsteps;
            }
        }

        #endregion

        /// <summary>
        /// Number of samples paired; it equals the sum of all cells in Frequence.
        /// </summary>
        public int Loops
        {
            get;
            private set;
        }


        /// <summary>
        /// Throws InvalidOperationException when the lengths differ. Example: elements 3.7 and 10.2
        /// at the same position add one to Frequence[3, 10].
        /// </summary>
        public CrossCorrelationData(SimulatedVector a1, SimulatedVector a2)
        {
            int n = a1.Length;
            if (n != a2.Length)
                throw new InvalidOperationException();

            Frequence = new int[gridsteps, gridsteps];
            for (int i = 0; i < n; i++)
            {
                Frequence[(int)a1[i], (int)a2[i]]++;
            }
            Scale1 = a1.Scale;
            Scale2 = a2.Scale;
            Loops = n;

            ComputeMax();
        }

        /// <summary>
        /// Largest single cell count, used as 100 % of the Z window.
        /// </summary>
        public int MaxValue
        {
            get;
            private set;
        }

 
        private void ComputeMax()
        {
            // Starts at int.MinValue so that any count, including 0, replaces it.
            int max = int.MinValue;
            for (int h = 0; h < Length; h++)
            {
                for (int r = 0; r < Length; r++)
                {
                    if (Frequence[h, r] > max)
                        max = Frequence[h, r];
                }
            }
            MaxValue = max;
        }

    }
}
