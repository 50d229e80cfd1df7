/*
 * Identifies a module to load, either by an already loaded Assembly or by a file name. It derives
 * the simple name and the file name from whichever of the two is set.
 */
using System;
using System.IO;
using System.Reflection;

namespace Evdavik.AppComposition.Modules
{
    [System.Diagnostics.DebuggerDisplay("AssName {Name}")]
    public struct AssName
    {
        public readonly string codebase;
        public readonly Assembly ass;

        public string Name
        {
            // Prefers the assembly's simple name, and otherwise uses the file name without its
            // extension; for example, Lib.Core.dll gives Lib.Core. A default instance with neither
            // value set throws here.
            get { return ass?.GetName()?.Name ?? Path.GetFileNameWithoutExtension(new FileInfo(codebase).Name); }
        }

        public AssName(string codebase)
        {
            if (string.IsNullOrEmpty(codebase))
                throw new ArgumentNullException();
            this.codebase = codebase;
            this.ass = null;
        }
        public AssName(Assembly ass)
        {
            this.codebase = null;
            this.ass = ass;
        }
        public AssName(AssemblyName ass)
            : this()
        {
            // A reference without a code base gets .dll appended unless it already ends in .exe or
            // .dll; for example, Lib becomes Lib.dll.
            this.codebase = ass.CodeBase ?? CodeBaseWithExtension(ass.Name);
            this.ass = null;
        }
        string CodeBaseWithExtension(string name)
        {
            if (name.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) || name.EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
                return name;
            return name + ".dll";
        }
        public string FilenameWithExtension()
        {
            return (ass?.CodeBase) ?? codebase;
        }
    }
}
