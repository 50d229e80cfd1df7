/*
 * Specification for an old member that is only read: it is not auto-created, and in XML-based
 * documents it is backed directly by an XmlDocDataItem rather than through the document's
 * CreateMember; other documents use the default path.
 */
using System;

namespace Evdavik.BaseData
{
	public class ObsoleteMemberSpecification : MemberSpecification
	{
		public ObsoleteMemberSpecification(string name, Type ElementType)
			: base(name, ElementType)
		{
			AutoCreate = false;
		}
		public override IDocumentMember CreateMember(IWritableDocument doc)
		{
			if (doc is XMLBasedDocument)
				return new XMLBasedDocument.XmlDocDataItem(doc as XMLBasedDocument, this);
			else
				return base.CreateMember(doc);
		}
	}
}
