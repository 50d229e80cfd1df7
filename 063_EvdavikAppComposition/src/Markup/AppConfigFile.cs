/*
 * An XML-serializable entry that pairs a key with a type name, read from the key and typename
 * attributes.
 */
using System.Xml.Serialization;

namespace Evdavik.AppComposition.Markup
{
    [System.Diagnostics.DebuggerDisplay("AppConfigFile {Key}")]
    public class AppConfigFile
    {
        [XmlAttribute("key")]
        public string Key { get; set; }

        [XmlAttribute("typename")]
        public string TypeName { get; set; }
    }
}
