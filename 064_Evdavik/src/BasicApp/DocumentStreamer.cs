/*
 * Keeps documents as XML. New and read documents both start from the template document, and
 * reading loads the stream's XML into that new document. Writing first pushes the document's data
 * into its XML through SaveData, then saves the XML with indentation.
 */
using System.Xml;
using Evdavik.Documents;
using System.IO;

namespace Evdavik.BasicApp
{
    public abstract class DocumentStreamer : IDocumentStreamer
    {
        protected DocumentStreamer()
        {
        }

        protected virtual IDocument CreateDocument() => new XMLBasedDocument(Gouvernour.Template);

        public virtual object DoFileNew() => CreateDocument();

        public virtual object DoFileRead(Stream str, IBaseStream crn)
        {
            IDocument newdoc = CreateDocument();
            ((XMLBasedDocument)newdoc).XmlDocument.Load(str);
            return newdoc;
        }

        public virtual void DoFileWrite(object document, Stream str, string filename)
        {
            var xmld = (XMLBasedDocument)document;
            // A document without XML gets a fresh one holding a single root element before
            // SaveData runs.
            if (xmld.XmlDocument == null)
            {
                xmld.XmlDocument = new XmlDocument();
                xmld.XmlDocument.AppendChild(xmld.XmlDocument.CreateElement("Unternehmen"));
            }
            xmld.SaveData();
            var xwr = new XmlTextWriter(str, null) { Formatting = System.Xml.Formatting.Indented };
            xmld.XmlDocument.Save(xwr);
        }
    }
}
