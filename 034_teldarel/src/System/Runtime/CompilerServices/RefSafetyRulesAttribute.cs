using System;

namespace System.Runtime.CompilerServices
{
    /// <summary>
    /// Indicates the language version with which the source was compiled.
    /// </summary>
    [AttributeUsage(AttributeTargets.Module, AllowMultiple = false, Inherited = false)]
    internal sealed partial class RefSafetyRulesAttribute : Attribute
    {
        /// <summary>
        /// Version is the ref-safety rules version; the attribute applies only to a module, at most
        /// once.
        /// </summary>
        public RefSafetyRulesAttribute(int version)
        {
            Version = version;
        }
    }

}
