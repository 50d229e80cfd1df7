/*
 * Sets the minimum and, when above 0, the maximum number of arguments a trailing params array
 * takes beyond the fixed parameters.
 */
using System;

namespace Evdavik.Algebra
{
    [AttributeUsage(AttributeTargets.Parameter, Inherited = true, AllowMultiple = false)]
    public class MinParamAttribute : Attribute
    {
        public int Min { get; set; }
        public int Max { get; set; }

        public MinParamAttribute() { }
        public MinParamAttribute(int min) { Min = min; }
    }
}
