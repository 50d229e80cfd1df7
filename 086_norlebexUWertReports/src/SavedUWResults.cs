/*
 * Defines the XML-serializable form of saved report results. A SavedUWResults holds OutcomeGroup
 * elements, each with a context, an alternative number, its SequelOutcome entries and extra
 * attributes taken from a dictionary. SequelOutcome keeps its value and supporting values as
 * objects marked XmlIgnore, and exposes proxy properties that XmlSerializer writes instead: a
 * "value" attribute or a "value" child element, plus numbered attributes A1, A2 and so on. Reading
 * back restores the supporting values as strings, while the value proxies and the group attributes
 * discard what is read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Infrastructure.Attributes;
using teldarel.MJPlanung;
using Evdavik.Properties;
using Evdavik.Documents;
using System.Xml.Serialization;
using Evdavik.Infrastructure;
using System.Xml;
using System.Globalization;

namespace norlebex.UWert.Reports
{
    [System.Diagnostics.DebuggerDisplay("SequelOutcome {id} {value}")]
    public class SequelOutcome
    {
        [XmlAttribute]
        public string id;

        /// <summary>
        /// formatted with InvariantCulture!
        /// </summary>
        [XmlAttribute("value")]
        public string _valuetext_
        {
            get
            {
                // A non-null value type or string becomes invariant-culture text, so 0.5 is
                // written as "0.5" in any locale. Any other object yields null, which
                // XmlSerializer leaves out, and is written by _valueelement_ instead.
                if (value != null)
                {
                    if (value.GetType().IsValueType)
                        return string.Format(CultureInfo.InvariantCulture, "{0}", value);
                    if (value is string)
                        return value.ToString();
                }
                return null;
            }
            // The setter discards the incoming text, so after deserialization value stays null.
            set
            {

            }
        }

        /// <summary>
        /// komplexe Objekte werden als Xml-Element "value" serialisiert
        /// </summary>
        [System.Xml.Serialization.XmlAnyElement]
        public XmlElement[] _valueelement_
        {
            get
            {
                // This is the complement of _valuetext_: only a non-null reference value other
                // than a string is written, as one "value" element filled by XmlConverter.
                if (value == null)
                    return null;
                if (value.GetType().IsValueType)
                    return null;
                if (value is string)
                    return null;
                var doc=new XmlDocument();
                var element=doc.CreateElement("value");
                XmlConverter.ObjectToXML(value, element, false);
                return new XmlElement[] { element };
            }
            set
            {

            }
        }

        [XmlIgnore]
        public object value;

        [XmlAnyAttribute()]
        public XmlAttribute[] XAttributes
        {
            get
            {
                if (supportingvalues == null)
                    return null;
                if (supportingvalues.Length == 0)
                    return null;
                var doc = new XmlDocument();
                // Zipping with Range(1, n) numbers the attributes from 1: supporting values 0.5
                // and "x" become A1="0.5" and A2="x".
                var q = supportingvalues.Zip(System.Linq.Enumerable.Range(1, supportingvalues.Length),
                    (x, y) =>
                    {
                        var id = doc.CreateAttribute("A" + y);
                        id.Value = string.Format(CultureInfo.InvariantCulture, "{0}", x);
                        return id;
                    }
                    );
                return q.ToArray();
            }
            set
            {
                if (value == null) return;
                if (value.Length == 0) return;
                var q = new List<object>();
                var i = 1;
                XmlAttribute a = null;
                // Reading stops at the first missing number, so with A1 and A3 present but no A2,
                // only A1 is restored. All values come back as strings.
                do
                {
                    a = value.FirstOrDefault(x => x.Name == "A" + i);
                    if (a != null)
                    {
                        q.Add(a.Value);
                        i++;
                    }
                } while (a != null);
                supportingvalues = q.ToArray();

            }
        }

        [XmlIgnore]
        public object[] supportingvalues;

        /// <summary>
        /// With no extra arguments, more is an empty array, so XAttributes writes no A attributes.
        /// </summary>
        public void Set(object value, params object[] more)
        {
            this.value = value;
            this.supportingvalues = more;
        }
    }


    public class SavedUWResults
    {
        [XmlElement("group")]
        public List<OutcomeGroup> groups;

        public SavedUWResults()
        {
            groups = new List<OutcomeGroup>();
        }
    }

    public class OutcomeGroup
    {
        [XmlAttribute]
        public string context;

        [XmlElement("outcome")]
        public List<SequelOutcome> list;

        [XmlAttribute]
        public int alternative;

        /// <summary>
        /// Backward Attribute To be Used to pass more enclosing description attributes to the summary file
        /// </summary>
        [XmlIgnore]
        public Dictionary<string, string> attributes;

        public OutcomeGroup()
        {
            list = new List<SequelOutcome>();
            attributes = new Dictionary<string, string>();
        }

        [XmlAnyAttribute]
        public XmlAttribute[] Items
        {
            get
            {
                // Each dictionary entry becomes one attribute on the group element. The setter
                // discards attributes read back.
                List<XmlAttribute> q = new List<XmlAttribute>();
                XmlDocument doc = new XmlDocument();
                foreach (var z in attributes)
                {
                    var aa = doc.CreateAttribute(z.Key);
                    aa.Value = z.Value;
                    q.Add(aa);
                }
                return q.ToArray();
            }
            set
            {
            }
        }
    }
}
