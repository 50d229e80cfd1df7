/*
 * Contract for writing histogram clusters into the writer's currently open element.
 */
using System.Xml;


namespace Evdavik.DropZone.Results.Serialization
{
    public interface IWriteMethod
    {
        void WriteXml(XmlWriter writer, histogramcluster[] cluster);
    }
}
