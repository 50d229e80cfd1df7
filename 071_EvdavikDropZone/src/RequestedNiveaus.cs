/*
 * Collects requested levels: a regular set fixed at construction plus extras added later. From
 * these it builds a sorted final snapshot and keeps the smallest regular level as MinRegular.
 */
using System.Collections.Generic;
using System.Linq;
using System;

namespace Evdavik.DropZone
{
    public class RequestedNiveaus : IRequestedNiveaus
    {
        private readonly double[] regular;
        private readonly List<double> extras;
        public RequestedNiveaus(IEnumerable<double> regular)
        {
            this.regular = Clean(regular);
            extras = new List<double>();
        }


        public void AddExtra(double niveau)
        {
            extras.Add(niveau);
        }


        public double[] All
        {
            get
            {
                return Clean(regular.Union(extras));
            }
        }

        static double[] Clean(IEnumerable<double> list)
        {
            List<double> list2 = list.ToList();
            list2.Sort();
            int index = 1;
            while (index < list2.Count)
            {
                // After sorting, each value is compared with the last kept value, so
                // near-duplicates within 1e-6 are dropped and the smaller one is kept. Example:
                // 1.0, 1.0000005, 2.0 becomes 1.0, 2.0.
                if (Math.Abs(list2[index] - list2[index - 1]) < 0.000001) list2.RemoveAt(index);
                else index++;
            }
            return list2.ToArray();
        }

        public IFinalRequestedNiveaus CreateFinal()
        {
            // regular[0] is the smallest regular level because Clean sorted the set; an empty
            // regular set throws here.
            return new FinalRequestedNiveaus(All, regular[0]);
        }
    }

    public class FinalRequestedNiveaus : IFinalRequestedNiveaus
    {
        private readonly double[] m_niveaus;
        public FinalRequestedNiveaus(IEnumerable<double> niveaus, double minRegular)
        {
            m_niveaus = niveaus.ToArray();
            Array.Sort(m_niveaus);
            MinRegular = minRegular;
        }

        public double MinRegular { get; }

        public double[] Niveaus()
        {
            // Returns the stored array itself, so any change a caller makes shows up in later
            // calls.
            return m_niveaus;
        }
    }
}
