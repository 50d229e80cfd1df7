/*
 * Holds an XML document as a flat list of node items and converts it both ways. ReadItems fills
 * the list from an XmlReader, and WriteItems rebuilds XML from it. WriteBinary and ReadBinary
 * store the list in a byte stream and read it back. Both read methods append to the items already
 * in the list.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace Evdavik.Framework.XmlCnv
{
    /// <summary>
    /// XML document as a flat list of nodes, stored in the binary .dat container: per node one
    /// XmlNodeType byte, then its name/value strings (elements: attribute count, name/value pairs,
    /// empty flag); XmlNodeType.None ends the list.
    /// </summary>
    public class XmlItemList : List<XmlItemList.Item>
    {
        public class Item
        {
            public XmlNodeType Type;
            public string Name;
            public string Value;
            public bool IsEmpty;
            public List<KeyValuePair<string, string>> Attributes = new List<KeyValuePair<string, string>>();
        }

        public void ReadItems(XmlReader rdr)
        {
            while (rdr.Read())
            {
                // Name and Value are taken before the attribute loop, because MoveToNextAttribute
                // changes what the reader reports.
                var it = new Item { Type = rdr.NodeType, Name = rdr.Name, Value = rdr.Value };
                switch (rdr.NodeType)
                {
                    case XmlNodeType.Element:
                        // IsEmptyElement is read while the reader is still on the element, before
                        // it moves to an attribute.
                        it.IsEmpty = rdr.IsEmptyElement;
                        while (rdr.MoveToNextAttribute()) it.Attributes.Add(new KeyValuePair<string, string>(rdr.Name, rdr.Value));
                        break;
                    case XmlNodeType.EndElement: case XmlNodeType.Text: case XmlNodeType.CDATA: case XmlNodeType.Comment:
                    case XmlNodeType.SignificantWhitespace:
                        break;
                    // Other node types, such as the XML declaration, processing instructions and
                    // insignificant whitespace, are skipped and never added.
                    default: continue;
                }
                Add(it);
            }
        }

        public void WriteBinary(BinaryWriter wr)
        {
            foreach (var it in this)
            {
                wr.Write((byte)it.Type);
                // An end element is stored as its type byte alone.
                if (it.Type == XmlNodeType.EndElement) continue;
                // A null value is written as "", since BinaryWriter cannot write a null string.
                // For example, <a x="1"/> is written as byte 1, "a", int 1, "x", "1", true.
                wr.Write(it.Type == XmlNodeType.Element ? it.Name : it.Value ?? "");
                if (it.Type != XmlNodeType.Element) continue;
                wr.Write(it.Attributes.Count);
                foreach (var a in it.Attributes) { wr.Write(a.Key); wr.Write(a.Value); }
                wr.Write(it.IsEmpty);
            }
            // The None byte (0) ends the list. ReadBinary stops on it, and a stream without it
            // makes ReadBinary run past its end.
            wr.Write((byte)XmlNodeType.None);
        }

        public void ReadBinary(BinaryReader rdr)
        {
            XmlNodeType type;
            while ((type = (XmlNodeType)rdr.ReadByte()) != XmlNodeType.None)
            {
                var it = new Item { Type = type };
                if (type != XmlNodeType.EndElement)
                {
                    // Reads fields in exactly the order WriteBinary writes them; the two methods
                    // must change together.
                    if (type == XmlNodeType.Element) it.Name = rdr.ReadString(); else it.Value = rdr.ReadString();
                    if (type == XmlNodeType.Element)
                    {
                        for (int n = rdr.ReadInt32(); n > 0; n--) it.Attributes.Add(new KeyValuePair<string, string>(rdr.ReadString(), rdr.ReadString()));
                        it.IsEmpty = rdr.ReadBoolean();
                    }
                }
                Add(it);
            }
        }

        public void WriteItems(XmlWriter wr)
        {
            // Writes a new declaration, because ReadItems dropped the one it read.
            wr.WriteStartDocument();
            foreach (var it in this)
            {
                switch (it.Type)
                {
                    case XmlNodeType.Element:
                        wr.WriteStartElement(it.Name);
                        foreach (var a in it.Attributes) wr.WriteAttributeString(a.Key, a.Value);
                        // An empty element is closed at once; any other element stays open until
                        // its EndElement item.
                        if (it.IsEmpty) wr.WriteEndElement();
                        break;
                    // Always writes an explicit closing tag, even when the element has no content.
                    case XmlNodeType.EndElement: wr.WriteFullEndElement(); break;
                    case XmlNodeType.CDATA: wr.WriteCData(it.Value); break;
                    case XmlNodeType.Comment: wr.WriteComment(it.Value); break;
                    // Text and significant whitespace are written escaped.
                    default: wr.WriteString(it.Value); break;
                }
            }
            wr.WriteEndDocument();
        }
    }
}
