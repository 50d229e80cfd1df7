/*
 * Identifies a risk factor by subsidiary id and factor id, and links a source factor to a target
 * factor for XML storage.
 */
using System.Xml.Serialization;
using System.Diagnostics;
using Evdavik;

namespace norlebex.Holding
{
    [DebuggerDisplay("affiliate={affiliate} rfid={rfid}")]
    public struct RFRef
    {
        public int affiliate;
        public string rfid;

        /// <summary>
        /// Affiliate 3 and rfid X give _3_X; without an rfid there is no id.
        /// </summary>
        public string simulationid { get { if (rfid != null) return string.Format("_{0}_{1}", affiliate, rfid); return null; } }
    }

    [DebuggerDisplay("source={source} target={target}")]
    public class RFReference
    {
        [XmlIgnore]
        public RFRef source;
        [XmlIgnore]
        public RFRef target;
        [XmlIgnore]
        public string simulationid { get { if (source.rfid != null) return string.Format("_{0}_{1}", source.affiliate, source.rfid); return null; } }

        public RFReference()
        {
            // -1 marks a side with no subsidiary set.
            source.affiliate = -1;
            target.affiliate = -1;
        }

        /// <summary>
        /// The attributes store both sides flat, since the struct fields themselves are not
        /// serialized.
        /// </summary>
        [XmlAttribute("sourceid")]
        public int sourceaffiliate { get { return source.affiliate; } set { source.affiliate = value; } }
        [XmlAttribute("sourcerf")]
        public string sourcerfid { get { return source.rfid; } set { source.rfid = value; } }
        [XmlAttribute("targetid")]
        public int targetaffiliate { get { return target.affiliate; } set { target.affiliate = value; } }
        [XmlAttribute("targetrf")]
        public string targetrfid { get { return target.rfid; } set { target.rfid = value; } }

        public RFRef GetSource()
        {
            // Falls back to the target when the source has no subsidiary.
            if (sourceaffiliate != -1) return source;
            return target;
        }
    }
}
