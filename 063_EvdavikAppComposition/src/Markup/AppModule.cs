/*
 * An XML element that names one assembly through its assemblyname attribute.
 */
using System.Xml.Serialization;

namespace Evdavik.AppComposition.Markup
{
    [System.Diagnostics.DebuggerDisplay("AppModule {assemblyname}")]
    public class AppModule
    {
        [XmlAttribute]
        public string assemblyname { get; set; }
    }
}
