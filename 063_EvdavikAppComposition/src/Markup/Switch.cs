/*
 * Holds a member name and its value as a string. The value is converted to and from objects
 * through the ISwitchConverter registered in Central under the SwitchConverter key.
 */
using System;
using System.Xml.Serialization;
using Evdavik.Services;
using Evdavik.Intern;

namespace Evdavik.AppComposition.Markup
{
    [System.Diagnostics.DebuggerDisplay("Switch {MemberName} {MemberValue}")]
    [XmlType("XSwitch")]
    public class Switch
    {
        public static readonly CentralKey<ISwitchConverter> SwitchConverter = "SwitchConverter";
        public string MemberName { get; set; }

        public string MemberValue { get; set; }

        /// <summary>
        /// Returns null when no converter is registered. Any exception from the conversion is
        /// replaced by an InvalidOperationException that names the member and value.
        /// </summary>
        public object GetObjectValue(Type SwitchType)
        {
            try
            {
                return Central.Instance.Get<ISwitchConverter>(SwitchConverter)?.StringToObject(SwitchType, MemberValue);
            }
            catch (Exception)
            {
                throw new InvalidOperationException("Switch exception in GetSwitch " + this.MemberName + " with Value " + this.MemberValue);
            }
        }
        /// <summary>
        /// MemberValue becomes null when no converter is registered.
        /// </summary>
        public void SetObjectValue(Type SwitchType, object CustomValue)
        {
            MemberValue = Central.Instance.Get<ISwitchConverter>(SwitchConverter)?.ObjectToString(SwitchType, CustomValue);
        }

    }

}
