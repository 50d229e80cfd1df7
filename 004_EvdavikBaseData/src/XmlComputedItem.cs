/*
 * XML chunk that writes a computed member's value. Before saving it copies the inner member's
 * current data object into its own field, then serializes that field on write and ignores the XML
 * on read, so the value is never restored from file. Serialization errors are passed to the
 * central error handler instead of propagating.
 */
using System;
using System.Xml;

namespace Evdavik.BaseData
{
    public class XmlComputedItem : XMLBasedDocument.XmlDocDataItem
    {
        IDocumentMember m_inner;

        public XmlComputedItem(XMLBasedDocument document, IDocumentMemberSpecification specification, IDocumentMember inner)
            : base(document, specification)
        {
            // A missing inner member fails at once with ArgumentNullException.
            m_inner = inner ?? throw new ArgumentNullException();
        }

        public override void BeforeSave()
        {
            m_dataobject = m_inner.DataObject; // adopt computed dataobject for later writing
        }
        
        protected override void ObjectToXML(XmlElement xml)
        {
            try
            {
                XmlConverter.ObjectToXML(m_dataobject, xml, false);
            }
            catch (Exception exc)
            {
                // Reporting instead of rethrowing lets the rest of the document still be written.
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(exc);
            }
        }

        /// <summary>
        /// Reading is empty, so after loading the member keeps being computed from the document.
        /// </summary>
        protected override void XmlToObject(XmlElement xml)
        {
            //nothing
        }
    }
}
