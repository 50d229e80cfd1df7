/*
 * Holds one configuration file's name, which XML serialization writes as a "Filename" element,
 * built from a plain string or from a FileInfo's full path.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace StratNav.Frame.Config
{
    public class ConfigItem : Evdavik.Infrastructure.IConfigItem
    {
        public ConfigItem() { }
        public ConfigItem(string filename) { FileName = filename; }
        public ConfigItem(FileInfo fileinfo) { FileName = fileinfo.FullName; }

        [XmlElement("Filename")]
        public string FileName { get; set; }
    }
}
