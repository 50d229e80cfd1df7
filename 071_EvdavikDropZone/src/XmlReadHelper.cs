/*
 * Provides extension methods that read typed values from XML attributes and nodes, append child
 * elements and map an element to an object. None of the readers throws on missing or malformed
 * input: a null attribute or node, a null value or text that fails to parse gives a fixed fallback
 * such as 0, false, null, default(DateTime) or default(T). Numbers are parsed with the invariant
 * culture, so "1.5" reads the same under any machine locale; ToDateTime is the exception and uses
 * the current culture. ToObject hands the node to XmlSerializer, while ToObjectReflected fills
 * simple public members from child elements with the same names.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Reflection;

namespace Evdavik.DropZone
{
    public static class XmlReadHelper
    {
        /// <summary>
        /// Only a missing attribute or a null Value counts as empty, so blank text returns false.
        /// </summary>
        public static bool IsEmpty(this XmlAttribute attr)
        {
            return attr?.Value == null;
        }

        public static double ToDouble(this XmlAttribute attr)
        {
            // The fallback here is 0, not ConvertToDouble's default NaN, so "abc" reads as 0.
            if (attr == null || attr.Value == null) return 0;
            return attr.Value.ToString().ConvertToDouble(0);
        }

        public static double? ToNDouble(this XmlAttribute attr)
        {
            // Returns null both when the attribute is missing and when its text does not parse;
            // "2.5" gives 2.5.
            if (attr == null || attr.Value == null) return null;
            return attr.Value.ToString().ConvertToNullableDouble();
        }

        public static DateTime ToDateTime(this XmlAttribute attr)
        {
            if (attr == null || attr.Value == null) return default(DateTime);

            DateTime result;
            // DateTime.TryParse uses the current culture, so the same text can parse differently
            // on different machines; a failure gives DateTime.MinValue.
            if (!DateTime.TryParse(attr.Value, out result)) return default(DateTime);
            return result;
        }

        public static T ToEnum<T>(this XmlAttribute attr) where T : struct
        {
            if (attr == null || attr.Value == null)
                return default(T);

            T result;
            // Enum.TryParse is case-sensitive here and also accepts numeric text, so "2" gives the
            // value 2 even if no member has that value.
            if (!Enum.TryParse(attr.Value, out result))
                return default(T);
            return result;
        }

        public static float ToFloat(this XmlAttribute attr)
        {
            if (attr == null || attr.Value == null) return 0.0f;
            return attr.Value.ToString().ConvertToSingle(0.0f);
        }

        public static int ToInt(this XmlAttribute attr)
        {
            if (attr == null || attr.Value == null) return 0;

            // NumberStyles.Any accepts thousands separators, currency signs and parentheses, so
            // "1,000" gives 1000; bad or overflowing text leaves result at 0.
            Int32.TryParse(attr.Value.ToString(), NumberStyles.Any, NumberFormatInfo.InvariantInfo, out int result);
            return result;
        }

        public static long ToLong(this XmlAttribute attr)
        {
            if (attr == null || attr.Value == null) return 0;

            Int64.TryParse(attr.Value.ToString(), NumberStyles.Any, NumberFormatInfo.InvariantInfo, out long result);
            return result;
        }

        public static bool ToBool(this XmlAttribute attr)
        {
            if (attr == null || attr.Value == null) return false;
            // An exact, case-sensitive match: "True" or "1" read as false.
            return attr.Value == "true";
        }

        public static double ToDouble(this XmlNode elem)
        {
            if (elem == null) return 0;
            // The node readers parse InnerText, which joins the text of all descendant nodes.
            return elem.InnerText.ConvertToDouble(0);
        }

        public static float ToFloat(this XmlNode elem)
        {
            if (elem == null) return 0.0f;
            return elem.InnerText.ConvertToSingle(0.0f);
        }

        public static int ToInt(this XmlNode elem)
        {
            if (elem == null) return 0;

            Int32.TryParse(elem.InnerText, NumberStyles.Any, NumberFormatInfo.InvariantInfo, out int result);
            return result;
        }

        public static long ToLong(this XmlNode elem)
        {
            if (elem == null) return 0;

            Int64.TryParse(elem.InnerText, NumberStyles.Any, NumberFormatInfo.InvariantInfo, out long result);
            return result;
        }
        public static bool ToBool(this XmlNode elem)
        {
            if (elem == null) return false;
            return elem.InnerText == "true";
        }

        public static XmlElement AddElement(this XmlElement element, string name)
        {
            // The new element is created through OwnerDocument, so element must already belong to
            // a document.
            return (XmlElement)element.AppendChild(element.OwnerDocument.CreateElement(name));
        }

        public static XmlElement AddElement(this XmlElement element, string name, string innerText)
        {
            var newElement = (XmlElement)element.AppendChild(element.OwnerDocument.CreateElement(name));
            newElement.InnerText = innerText;
            return newElement;
        }

        public static double ConvertToDouble(this string input, double FailValue = double.NaN)
        {
            // NumberStyles.Float allows a sign, an exponent and surrounding whitespace but no
            // thousands separator: "1e3" gives 1000, while "1,000" gives FailValue.
            if (double.TryParse(input, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out double d))
                return d;
            return FailValue;
        }
        public static double? ConvertToNullableDouble(this string input, double? FailValue = null)
        {
            if (double.TryParse(input, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out double d))
                return d;
            return FailValue;
        }

        public static float ConvertToSingle(this string input, float FailValue = Single.NaN)
        {
            if (float.TryParse(input, NumberStyles.Float, NumberFormatInfo.InvariantInfo, out float d))
                return d;
            return FailValue;
        }

        public static T ToObject<T>(this XmlElement elem, string member)
        {

            // member is an XPath relative to elem; when nothing matches, the result is default(T).
            var node = elem.SelectSingleNode(member);
            if (node != null)
            {
                // The root name and namespace come from the matched node, so XmlSerializer accepts
                // it even when its name differs from T's default root. A new serializer is built
                // on every call.
                var xs = new XmlSerializer(typeof(T), new XmlRootAttribute(node.LocalName) { Namespace = node.NamespaceURI });

                return (T)xs.Deserialize(new XmlNodeReader(node));
            }
            return default(T);
        }

        public static T ToObjectReflected<T>(this XmlElement elem, string member)
        {

            var node = elem.SelectSingleNode(member);
            if (node != null)
            {

                // T needs a public parameterless constructor; without one GetConstructor returns
                // null and the Invoke call throws.
                T obj = (T)(typeof(T).GetConstructor(Type.EmptyTypes)).Invoke(null);
                foreach (FieldInfo info in typeof(T).GetFields(BindingFlags.Public | BindingFlags.Instance))
                {
                    // Each public double, float, int or string member is read from the child
                    // element with the member's name; a missing child gives 0 or null and
                    // overwrites any constructor default. Members of other types keep their
                    // constructor values.
                    if (info.FieldType == typeof(double)) info.SetValue(obj, node.SelectSingleNode(info.Name).ToDouble());
                    else if (info.FieldType == typeof(float)) info.SetValue(obj, node.SelectSingleNode(info.Name).ToFloat());
                    else if (info.FieldType == typeof(int)) info.SetValue(obj, node.SelectSingleNode(info.Name).ToInt());
                    else if (info.FieldType == typeof(string)) info.SetValue(obj, node.SelectSingleNode(info.Name)?.InnerText);
                }
                foreach (var info in typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance))
                {
                    if (info.PropertyType == typeof(double)) info.SetValue(obj, node.SelectSingleNode(info.Name).ToDouble());
                    else if (info.PropertyType == typeof(float)) info.SetValue(obj, node.SelectSingleNode(info.Name).ToFloat());
                    else if (info.PropertyType == typeof(int)) info.SetValue(obj, node.SelectSingleNode(info.Name).ToInt());
                    else if (info.PropertyType == typeof(string)) info.SetValue(obj, node.SelectSingleNode(info.Name)?.InnerText);
                }
                return obj;
            }
            return default(T);
        }
    }
}
