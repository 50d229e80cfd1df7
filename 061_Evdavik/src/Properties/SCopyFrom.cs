/*
 * Copies double values from one PropertyProvider into another. One overload reads through given
 * accessors and writes by each accessor's name; the other reads and writes each listed item by
 * name.
 */
using Evdavik.Algebra.Variables.Generator;
using System.Collections.Generic;

namespace Evdavik.Properties
{
    public static class SCopyFrom
    {
        public static void CopyDoubleFrom(this PropertyProvider dest, PropertyProvider source, IEnumerable<IPropertyAccessor<double>> sourceAccessor)
        {
            foreach (var m in sourceAccessor)
            {
                // The accessor reads from the source, and its Name selects the destination item,
                // so both providers must know that name.
                dest[m.Name] = m[source];
            }
        }
        public static void CopyDoubleFrom(this PropertyProvider dest, PropertyProvider source, IEnumerable<string> member)
        {
            foreach (var m in member)
            {
                dest[m] = source[m];
            }
        }
    }
}
