/*
 * Extends a loaded module with its own lists of facility switches and nodes. GetSwitches and
 * GetNodes merge those lists with the ones held by the module's dependency modules.
 */
using System.Collections.Generic;
using Evdavik.AppComposition.Modules;
using System.Linq;

namespace Evdavik.AppComposition.Facility
{
    public class DLL : XDLL
    {
        private readonly List<FacilitySwitch> switches;
        private readonly List<FacilityNode> nodes;

        public DLL(string name) : base(name)
        {
            this.switches = new List<FacilitySwitch>();
            this.nodes = new List<FacilityNode>();
        }
        public int SwitchCount
        {
            get { return switches.Count; }
        }
        public int NodeCount
        {
            get { return nodes.Count; }
        }
        public void AddSwitch(FacilitySwitch ss)
        {
            switches.Add(ss);
        }
        public void AddNode(FacilityNode dn)
        {
            nodes.Add(dn);
        }

        /// <summary>
        /// Appends this module's switches, then those of each direct dependency, to the caller's
        /// list without clearing it. Dependencies are read one level deep. Every dependency must be
        /// a DLL, or Cast throws InvalidCastException.
        /// </summary>
        public void GetSwitches(List<FacilitySwitch> list)
        {
            list.AddRange(this.switches);
            list.AddRange(dependencies.Cast<DLL>().SelectMany(d => d.switches));
        }

        /// <summary>
        /// Uses the same order and the same cast rule as GetSwitches, applied to nodes.
        /// </summary>
        public void GetNodes(List<FacilityNode> list)
        {
            list.AddRange(this.nodes);
            list.AddRange(dependencies.Cast<DLL>().SelectMany(d => d.nodes));
        }
    }
}
