/*
 * A switch bound to a public static field or property, named by assembly, class and member. Read
 * copies the member's current value into MemberValue as text. Apply converts MemberValue back and
 * writes it into the member. Both use TypeReader.FindMember and the switch converter.
 */
using System.Reflection;
using System.Xml.Serialization;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.AppComposition.Markup
{
    [System.Diagnostics.DebuggerDisplay("AppSwitch {Name}")]
    public class AppSwitch : Switch
    {
        public string AssemblyName { get; set; }

        public string ClassName { get; set; }

        [XmlIgnore()]
        public string Name { get { return ClassName + "." + MemberName; } }

        /// <summary>
        /// When FindMember yields no member, or one that is neither a field nor a property, the
        /// method returns and MemberValue is left unchanged.
        /// </summary>
        public void Read(TypeReader reader)
        {
            object info = reader.FindMember(AssemblyName, ClassName, MemberName).Item1;
            FieldInfo f = info as FieldInfo;
            if (f != null)
            {
                SetObjectValue(f.FieldType, f.GetValue(null));
                return;
            }
            PropertyInfo pinfo = info as PropertyInfo;
            if (pinfo != null)
            {
                SetObjectValue(pinfo.PropertyType, pinfo.GetValue(null, null));
                return;
            }
        }
        /// <summary>
        /// Reverses Read and follows the same no-op rule when lookup fails. A conversion failure
        /// surfaces as InvalidOperationException from GetObjectValue.
        /// </summary>
        public void Apply(TypeReader reader)
        {
            object info = reader.FindMember(AssemblyName, ClassName, MemberName).Item1;
            FieldInfo f = info as FieldInfo;
            if (f != null)
            {
                f.SetValue(null, GetObjectValue(f.FieldType));
                return;
            }
            PropertyInfo pinfo = info as PropertyInfo;
            if (pinfo != null)
            {
                pinfo.SetValue(null, GetObjectValue(pinfo.PropertyType), null);
                return;
            }
        }

        /// <summary>
        /// Works like Apply(TypeReader) for a member the caller has already resolved. Null is
        /// passed as the target, so the member must be static.
        /// </summary>
        public void Apply(MemberInfo info)
        {
            FieldInfo f = info as FieldInfo;
            if (f != null)
            {
                f.SetValue(null, GetObjectValue(f.FieldType));
                return;
            }
            PropertyInfo pinfo = info as PropertyInfo;
            if (pinfo != null)
            {
                pinfo.SetValue(null, GetObjectValue(pinfo.PropertyType), null);
                return;
            }
        }
    }
}
