/*
 * Three Dictionary subclasses accumulate a value per key: one counts occurrences, one multiplies
 * factors and one sums amounts; each Range method applies its single-key method to every item of
 * the sequence.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Algebra.Collections
{
    /// <summary>
    /// sammelt für jedes Element, wie oft es kommt
    /// </summary>
    public class CountingDictionary<TKey> : Dictionary<TKey,int>
    {
        public void Enclose(TKey t)
        {
            // First sight stores 1, later sights increment, e.g. enclosing the same key twice
            // gives 2.
            if (this.TryGetValue (t, out int value)) {
                this [t] = value + 1;
            } else {
                this [t] = 1;
            }
        }
        public void EncloseRange(IEnumerable<TKey> range)
        {
            foreach (TKey t in range) this.Enclose (t);
        }
    }
    /// <summary>
    /// multipliziert für jedes Element die übergebenen Faktoren auf
    /// </summary>
    public class MultiplyingDictionary<TKey> : Dictionary<TKey,double>
    {
        public MultiplyingDictionary() : base() {}
        public MultiplyingDictionary(IEqualityComparer<TKey> comparer) : base(comparer) {}

        public void Enclose(TKey t,double factor)
        {
            // A factor of 1 is skipped, so it never creates an entry; a new key stores the factor
            // itself, e.g. 2 then 3 give 6.
            if (factor == 1) return;
            if (this.TryGetValue (t, out Double value)) {
                this [t] = value *factor;
            } else {
                this [t] = factor;
            }
        }
        public void EncloseRange(IEnumerable<TKey> range,double factor)
        {
            if (factor == 1) return;
            foreach (TKey t in range) this.Enclose (t,factor);
        }
    }
    public class AddingDictionary<TKey> : Dictionary<TKey,double>
    {
        public void Enclose(TKey t,double addvalue)
        {
            // A new key starts at addvalue, so enclosing 1.5 twice gives 3.
            if (this.TryGetValue (t, out Double value)) {
                this [t] = value + addvalue;
            } else {
                this [t] = addvalue;
            }
        }
        public void EncloseRange(IEnumerable<TKey> range,double addvalue)
        {
            foreach (TKey t in range) this.Enclose (t,addvalue);
        }
    }
}
