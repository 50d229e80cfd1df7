/*
 * Declares three attributes for classes, methods or properties. One is a debug marker with a
 * MarkStyle, one is a dependency that names an item and an optional group, and one holds a formula
 * string. Only DependsOn may be applied several times to the same target.
 */
using System;

namespace Evdavik.Properties
{
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property
        , AllowMultiple = false)]
    public class DebugMark : Attribute
    {
        public MarkStyle Style { get; set; }
        public DebugMark()
        {

        }
    }

    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method | AttributeTargets.Property
        , AllowMultiple = true)]
    public class DependsOn : Attribute
    {
        public string Item { get; set; }
        public string Group { get; set; }
        public DependsOn() { }
        /// <summary>
        /// The group defaults to null, which marks a plain dependency. A named group such as
        /// "Vorjahr" changes how AnalyzeHelper resolves the item.
        /// </summary>
        public DependsOn(string item, string group = null)
        {
            Item = item;
            Group = group;
        }
    }

    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method | AttributeTargets.Property
        , AllowMultiple = false)]
    public class InnerFormula : Attribute
    {
        public string Formula { get; set; }
        public InnerFormula() { }
        public InnerFormula(string formula)
        {
            Formula = formula;
        }
    }



}
