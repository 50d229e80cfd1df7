using System.Xml;

namespace RemoteControlClient.SimResult
{
    public partial class ResultSerializer
    {
        /// <summary>
        /// Reads the &lt;result&gt; entries of a saved simulation result (EqualTo entries copy
        /// an earlier result).
        /// </summary>
        public Evdavik.Sim.Findings XmlToObject(XmlElement element)
        {
            var findings = new Evdavik.Sim.Findings();
            if (element != null)
                findings.XmlToResults(element);
            return findings;
        }
    }
}
