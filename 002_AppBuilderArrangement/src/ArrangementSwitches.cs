/*
 * Holds the arrangement's top-level switches, each built from a facility switch in order, and
 * finds one by name.
 */
using System.Linq;
using AppBuilder.Facility;
using System.Xml.Serialization;

namespace AppBuilder.Arrangement
{
    public class ArrangementSwitches
    {
        [XmlElement("Switch")]
        public ArrangementSwitch[] Switches;
        
        public ArrangementSwitches() { }
        public ArrangementSwitches(System.Collections.Generic.IEnumerable<FacilitySwitch> fs)
        {
            Switches = fs.Select(x => new ArrangementSwitch(x)).ToArray();
        }

        public ArrangementSwitch this[string key]
        {
            get 
            {
                var f = Switches;
                if(f == null)return null;
                // The first name match ignoring case wins, so a duplicate name hides later
                // entries; null comes back for no match or an unset array.
                return f.FirstOrDefault(x => string.Equals(x.Name, key, System.StringComparison.OrdinalIgnoreCase)); 
            }
        }
    }
}
