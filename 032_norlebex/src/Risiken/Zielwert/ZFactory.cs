/*
 * Builds the target positions, the sample arrays and the target functions for the search. The
 * constructor merges target entries that share a Y property and period offset into one ZPosition
 * and writes its index back into each entry, so every ZElement has one Y slot per distinct pair.
 * Arrays get Steps + 1 elements. The CreateFunction variants choose a single-target or
 * multi-target function by the number of ZPositions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting.Messaging;

namespace norlebex.Risiken.Zielwert
{
    public class ZFactory
    {
        private readonly int m_yElements;
        private readonly int m_steps;
        private readonly ZLimitedPosition[] m_zielwertpositions;
        private readonly ZPosition[] m_ziele;

        public ZFactory(int steps, ZLimitedPosition[] positions)
        {
            m_zielwertpositions = positions;
            m_ziele = m_zielwertpositions
                .GroupBy(x => new { x.Position, x.OffsetPeriod }) // make distinct positions in y-direction, also those with different zielwerte
                .Select((x, index) =>
                {
                    // Indexes follow first appearance: entries (a,0), (a,0), (b,0) get indexes 0,
                    // 0 and 1, with two Y slots. The passed entries are changed in place.
                    foreach (var z in x) z.ZPositionIndex = index; // make sure to set ZElement.Y in correct order
                    return new ZPosition(index, x.Key.Position, x.Key.OffsetPeriod);
                })
                .ToArray();
            
            m_steps = steps;
            m_yElements = m_ziele.Length; // Wert für Korrelationen
        }

        public ZFactory(int steps, IEnumerable<Zielposition> _positions, int PeriodsPerElement = 1) : this(steps, Functions(_positions, PeriodsPerElement).ToArray()) { }

        public ZLimitedPosition[] Positions => m_zielwertpositions;

        public ZPosition[] Ziele => m_ziele;

        public int Steps => m_steps;

        // computed
        public ZArray CreateArray(ZElement von, ZElement bis) => new ZArray(von, bis, m_steps + 1);
        public ZElement CreateElement(double x) => new ZElement(x, m_yElements);

        public static IEnumerable<ZLimitedPosition> Functions(IEnumerable<Zielposition> positions, int PeriodsPerElement)
        {
            // Yields one entry per offset, position and target value, in that order; 2 positions
            // with 2 targets each and PeriodsPerElement 2 give 8 entries.
            for (int offsetPeriod = 0; offsetPeriod < PeriodsPerElement; offsetPeriod++) // mehrere Periodensprünge in die Vergangenheit
                foreach (Zielposition p in positions)
                {
                    if (p == null) throw new InvalidOperationException("ZFactory p==null");
                    if (p.ZielWerte == null) throw new InvalidOperationException("ZFactory Zielwerte==null");
                    // Each target value gets the range [ziel - 1, ziel].
                    foreach (double ziel in p.ZielWerte)
                        yield return new ZLimitedPosition(p.Name, ziel, offsetPeriod)
                        {
                            ZielwertRange = new ZRange() { von = ziel - 1, bis = ziel }
                        };
                }
        }

        #region Functions

        private ZielwertFunction ZF(string yname) => new ZielwertFunction(yname);

        public IZielwertfunction CreateFunction(string xname, SetXValue xvalue, norlebex.Massnahmen.JAAusgleich ausgleich)
        {
            switch (m_ziele.Length)
            {
                // With no target positions there is no function, and null is returned.
                case 0: return null;
                case 1: return new ZImpactFunction1(xname, ZF(m_ziele[0].Name), xvalue, ausgleich);
                default: return new ZImpactFunction(xname, m_ziele.Select(x => ZF(x.Name)).ToArray(), xvalue, ausgleich);
            }
        }

        private ZielwertFunction ZF(string yname, teldarel.data.Jahresabschluss period) => new ZielwertFunctionFixedYear(yname, period);

        public IZielwertfunction CreateFunctionFixedYear(string xname, SetXValue xvalue, norlebex.Massnahmen.JAAusgleich ausgleich, teldarel.data.Jahresabschluss[] periods)
        {
            // A single target with a single period uses the plain function, not the fixed-year
            // one. Otherwise each target reads the period at its OffsetPeriod index, so periods
            // must be longer than the largest offset.
            if (m_ziele.Length == 0) return null;
            else if (m_ziele.Length == 1 && periods.Length == 1) return new ZImpactFunction1(xname, ZF(m_ziele[0].Name), xvalue, ausgleich);
            else
            {
                ZielwertFunction[] fns = m_ziele.Select(x => ZF(x.Name, periods[x.OffsetPeriod])).ToArray();
                return new ZImpactFunction(xname, fns, xvalue, ausgleich);
            }
        }

        #endregion
    }
}
