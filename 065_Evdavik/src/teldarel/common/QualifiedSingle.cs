/*
 * Float that can be marked empty. It serializes to XML with the flag as an attribute and the
 * number as element text, and when empty both ToString overloads return an empty string.
 */
using System;
using System.Xml.Serialization;

namespace teldarel.common
{
  public class QualifiedSingle
  {
    [XmlAttribute]
    public bool empty
    {
      get;
      set;
    }
    [XmlText]
    public float value
    {
      get;
      set;
    }

    public override string ToString()
    {
      if (!this.empty)
      return this.value.ToString();
      else
      return "";
    }
    public String ToString(string formatstring)
    {
      if (!empty)
        return value.ToString(formatstring);
      else
        return string.Empty;
    }
  }
}
