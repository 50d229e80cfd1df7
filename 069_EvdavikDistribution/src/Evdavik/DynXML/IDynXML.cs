/*
 * Exposes an object's XML text together with leftover XmlElements, a list of objects and
 * specifications.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;

namespace Evdavik.DynXML
{
    public interface IDynXML
    {
        IList<XmlElement> unknown { get; }
        IList dynobjects { get; }
        IEnumerable<IDynXMLSpecification> specs { get; }
        String xmltext { get; set; }
    }
}
