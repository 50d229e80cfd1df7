/*
 * Tags an array parameter with a rank; a rank of 2 lets overload resolution accept a flattened
 * two-dimensional array.
 */
using System;

namespace Evdavik.Algebra
{
    [AttributeUsage(AttributeTargets.Parameter, Inherited = true, AllowMultiple = false)]
    public class AllowRankAttribute : Attribute
    {
        public int Rank { get; set; }
        public AllowRankAttribute(int rank) { this.Rank = rank; }
    }

}
