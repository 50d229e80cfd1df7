/*
 * Two discrete uniform distributions built on Schadensverteilung and its m_generator. One returns
 * one value from a fixed array of doubles, and the other returns an index from 0 to N-1 as a
 * double. Both split the int range into equal slots of int.MaxValue / count and map either a
 * generator int or a level in [0,1] to a slot, clamping to the top slot. Draw() locks the shared
 * generator only around Next(), and Draw(niveau) does not use the generator.
 */
using System;

namespace Evdavik.Destiny
{
    [Serializable]
    //german docu see 1318A10-1
    public class SchadensverteilungDiskretGleichverteiltDouble : Schadensverteilung
    {
         /// <summary>
         /// The caller's array is kept by reference, not copied.
         /// </summary>
         readonly double[] m_discreteValues;

         readonly int m_part;

        public SchadensverteilungDiskretGleichverteiltDouble(double[] discreteValues)
        {
            if (discreteValues == null)
            {
                throw new ArgumentNullException("SchadensverteilungDiskretGleichverteilt discreteValues");
            }

            if (discreteValues.Length < 2)
            {
                throw new ArgumentException("SchadensverteilungDiskretGleichverteilt discreteValues.Length < 2");
            }

            // Slot width. For 3 values it is 2147483647 / 3 = 715827882. Because integer division
            // drops the remainder, the very top ints fall past the last slot and need the clamp in
            // Draw.
            m_part = int.MaxValue/discreteValues.Length;
            m_discreteValues = discreteValues;
        }

        public override double Draw()
        {
            int next;
            lock (m_generator)
            {
                next = m_generator.Next();
            }
            // Example with 3 values: next = 2147483647 gives 2147483647 / 715827882 = 3, which is
            // clamped to index 2.
            return m_discreteValues[Math.Min(next / m_part, m_discreteValues.Length - 1)];
        }

        public override double Draw(double niveau)
        {
            // The level is scaled to the int range and then divided into slots. For example, 0.5
            // with 3 values gives 1073741823 / 715827882 = 1, which is the middle value.
            return m_discreteValues[Math.Min((int)(niveau * (double) int.MaxValue)/m_part, m_discreteValues.Length - 1)];
        }

        #region Codegeneration

        public override void Dump(System.CodeDom.Compiler.IndentedTextWriter writer)
        {
            writer.WriteLine(ToString());
        }

        #endregion


        public override string ToString()
        {
            System.Collections.Generic.List<string> stl = new System.Collections.Generic.List<string>();
            return string.Format("Diskrete Verteilung aus vorgegebenen Werten" + String.Join("; ", stl.ToArray()));
        }

        #region ComparableTo

        public override double DistributionPossibility()
        {
            return 1.0;
        }

        public override int MinimumSample()
        {
            return 1000;
        }

        #endregion
    }


    //german docu see 1318A10-1
    public class SchadensverteilungDiskretGleichverteilt : Schadensverteilung
    {
        readonly int m_part;

        readonly int m_N;

        /// <summary>
        /// N below 2 is rejected, and results lie in 0 to N-1.
        /// </summary>
        public SchadensverteilungDiskretGleichverteilt(int N)
        {
            if (N < 2)
            {
                throw new ArgumentException("SchadensverteilungDiskretGleichverteilt N < 2");
            }

            m_part = int.MaxValue / N;
            m_N = N;
        }

        public override double Draw()
        {
            int next;
            lock (m_generator)
            {
                next = m_generator.Next();
            }
            // Returns the slot index itself, converted to double.
            return Math.Min(next / m_part, m_N - 1);
        }

        public override double Draw(double niveau)
        {
            // A level of 1.0 gives int.MaxValue / m_part, which can reach N and is clamped to N-1.
            return Math.Min(((int)(niveau * (double)int.MaxValue))/ m_part, m_N - 1);
        }

        #region Codegeneration

        public override void Dump(System.CodeDom.Compiler.IndentedTextWriter writer)
        {
            writer.WriteLine(ToString());
        }

        #endregion


        public override string ToString()
        {
            System.Collections.Generic.List<string> stl = new System.Collections.Generic.List<string>();
            return string.Format("Diskrete Verteilung " + String.Join("; ", stl.ToArray()));
        }

        #region ComparableTo

        public override double DistributionPossibility()
        {
            return 1.0;
        }

        public override int MinimumSample()
        {
            return 1000;
        }

        #endregion
    }
}
