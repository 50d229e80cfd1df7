/*
 * Describes a configurable switch for XML, copied either from a facility switch or from a node's
 * own switch. Both constructors end by encoding the member's .NET type as text in SwitchType:
 * enums as their value and name list, a fixed set of plain types as their full name, and any other
 * type is refused with NotSupportedException.
 */
using Evdavik.Strain;
using System;
using System.Xml;
using System.Xml.Serialization;
using Evdavik.Infrastructure.Descriptors;
using AppBuilder.Facility;
using System.Linq;
using System.Diagnostics;

namespace AppBuilder.Arrangement
{
    [XmlType("Switch")]
    [DebuggerDisplay("ArrangementSwitch {Name} {Category} {DefaultValue}")]
    public class ArrangementSwitch
    {
        [XmlAttribute]
        public string Name;

        [XmlAttribute]
        public string Category;

        [XmlAttribute]
        public string Description { get; set; }


        [XmlAttribute]
        public string EnumClass { get; set; }
        /// <summary>
        /// Lacking XmlAttribute, this array is written as a child element rather than an attribute.
        /// </summary>
        public string [] EnumOptions { get; set; }

        [XmlAttribute]
        public string DefaultValue;

        [XmlAttribute]
        public string SwitchType;

        [XmlAttribute]
        public bool Native;

        public ArrangementSwitch() { }

        public ArrangementSwitch(FacilitySwitch fs)
        {
            Name = fs.Name;
            Category = fs.Category;
            Description = fs.externalswitch.Description;
            Native = fs.externalswitch.Native;
            DefaultValue = fs.DefaultValue;
            EnumClass = fs.externalswitch.EnumClass;
            EnumOptions = fs.EnumOptions;
            SetType(fs.SwitchType);
        }

        public ArrangementSwitch(FacilityNodeSwitch fns)
        {
            Name = fns.name;
            Category = null;
            Description = fns.description;
            EnumClass = fns.EnumClass;
            EnumOptions = fns.EnumItems;
            SetType(fns.MemberType);
        }

        private void SetType(Type SwitchType)
        {
            if (SwitchType.IsEnum)
            {
                // Enums carrying FlagsAttribute are tagged Flags, all others Enum.
                var flags = SwitchType.GetCustomAttributes(typeof(FlagsAttribute), true).Length > 0 ? "Flags" : "Enum";
                var names = Enum.GetNames(SwitchType);
                var values = Enum.GetValues(SwitchType);
                // Each name is paired with its value as value:name, e.g. Red=0, Green=1 gives
                // Enum=0:Red,1:Green; values are read as int, so the enum must be int-based.
                this.SwitchType = string.Format("{0}={1}", flags, string.Join(",", names.Zip(values.Cast<int>(), (name, value) => string.Format("{0}:{1}", value, name))));
            }
            else if (SwitchType.IsValueType || SwitchType == typeof(string) || SwitchType == typeof(string[]) || SwitchType == typeof(System.Drawing.Image) || SwitchType == typeof(System.Drawing.Brush))
            {
                // Value types, string, string[], Image and Brush keep their full name, e.g.
                // System.Int32.
                this.SwitchType = SwitchType.FullName;
            }
            else throw new NotSupportedException("Type " + SwitchType.FullName + " not supported");
        }
    }
}
