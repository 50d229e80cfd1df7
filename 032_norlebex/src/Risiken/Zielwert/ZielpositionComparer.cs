/*
 * Equality defers to Zielposition.Equals; the hash sums the target count, the name hash (ignoring
 * case) and the Verletzung hash, treating null parts as 0.
 */
using System;
using System.Collections.Generic;

namespace norlebex.Risiken.Zielwert
{
    public class ZielpositionComparer : IEqualityComparer<Zielposition>
    {
        public bool Equals(Zielposition x, Zielposition y) => x.Equals(y);

        public int GetHashCode(Zielposition obj) => (obj.ZielWerte?.Length ?? 0) + (obj.Name == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode(obj.Name)) + obj.Verletzung.GetHashCode();
    }
}
