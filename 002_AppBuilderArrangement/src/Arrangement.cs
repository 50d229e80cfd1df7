/*
 * Builds an XML-serializable snapshot of a facility's nodes, switches and enums, and stores the
 * facility's code files as one shared directory plus names relative to it. The snapshot comes
 * either from a loaded facility passed to the constructor, or from the parameterless
 * LoadFacility(), which joins CodeDirectory back onto each codebase entry, loads a new facility
 * and replaces all three collections. GetModules reports only the .dll entries.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using AppBuilder.Facility;
using Evdavik.GlobalRes;
using System.Xml.Serialization;

namespace AppBuilder.Arrangement
{
    public class Arrangement
    {
        public ArrangementSwitches Switches;
        public ArrangementNodes Nodes;
        public ArrangementEnums Enums;

        public string[] codebase { get; set; }
        
        public string CodeDirectory
        {
            get;
            set;
        }

        public Arrangement()
        {

        }
        public Arrangement(Facility.Facility fac)
		{
            LoadFacility(fac);
		}

        public bool IsValid
        {
            get
            {
                // True only once all three collections are set; the parameterless constructor
                // leaves them null until a load succeeds.
                return Enums != null && Nodes != null && Switches != null;
            }
        }
        protected void LoadFacility(Facility.Facility fac)
        {

            Nodes = new ArrangementNodes(fac.Nodes);
            Switches = new ArrangementSwitches(fac.Switches);
            Enums = new ArrangementEnums(fac.Enums);

            SetAbsoluteCodeBase(fac.codebase);
        }

        public void SetAbsoluteCodeBase(string[] value)
        {
            if (value == null) return;
            if (value.Length == 0) return;

            // A single path splits into file name and directory, e.g. C:\src\a.dll gives entry
            // a.dll and CodeDirectory C:\src.
            if (value.Length == 1)
            {
                var f = new FileInfo(value[0]);
                value[0] = f.Name;
                CodeDirectory = f.DirectoryName;
            }
            else
            {
                // Several paths share the shortest case-insensitive common prefix, cut back past
                // the last separator so no name is split: C:\src\ab.dll and C:\src\ac.dll differ
                // at 8, the separator before 7 is at 6, so the cut is 7.
                var firstDifference = int.MaxValue;
                for (int i = 1; i < value.Length; i++)
                {
                    firstDifference = Math.Min(firstDifference, Helper.FirstDifference(value[0], value[i]));
                }
                // With no separator before the difference the cut becomes 0 and entries stay
                // whole.
                if (firstDifference > 0)
                    firstDifference = value[0].LastIndexOfAny(new[] { '\\', '/' }, firstDifference - 1) + 1;

                var abspath = value[0].Substring(0, firstDifference);
                for (int i = 0; i < value.Length; i++)
                {
                    value[i] = value[i].Substring(firstDifference);
                }

                CodeDirectory = abspath;
            }

            codebase = value;
        }

        public bool LoadFacility()
        {
            // Returns false and keeps the current collections when there is no codebase or the
            // load fails; empty entries are skipped.
            if (codebase == null) return false;

            var fac = new Facility.Facility() { codebase = codebase.Where(c => !string.IsNullOrEmpty(c)).Select(c => Path.Combine(CodeDirectory, c)).ToArray() };
            if (!fac.Load())
                return false;
            LoadFacility(fac);
            return true;
        }

        [XmlIgnore]
        public List<AppModule> GetModules
        {
            get
            {
                if (codebase == null) return new List<AppModule>();

                // The .dll match on the extension ignores case.
                return  codebase.Select(x => new FileInfo(x)).Where(f => string.Equals(f.Extension, ".dll",System.StringComparison.OrdinalIgnoreCase)).Select(f=>new AppModule(){assemblyname = f.Name} ).ToList();
            }
        }
    }
}
