/*
 * Holds a facility's named enums as XML-serializable lists of items, each item copying its
 * source's name, description and the Required and Recommended values. Lookups by enum name and by
 * item name ignore case.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.GlobalRes;
using Evdavik.Infrastructure.Descriptors;
using System.Xml.Serialization;
using System.Diagnostics;

namespace AppBuilder.Arrangement
{
    public class ArrangementEnums
    {
        [XmlElement("Enums")]
        public ArrangementEnum[] Enums;

        public ArrangementEnums() { }
        public ArrangementEnums(IEnumerable<KeyValuePair<string,AppEnum[]>> items)
        {
            // Each pair becomes one enum: the key is its name and each value entry becomes one
            // item, in source order.
            Enums = items.Select(f => new ArrangementEnum()
            {
                EnumName = f.Key,
                Items = f.Value.Select(x => new ArrangementEnumItem(x)).ToArray()
            }).ToArray();
        }

        public ArrangementEnum this[string key]
        {
            // An unknown name yields a new ArrangementEnum rather than null; its EnumName and
            // Items stay null.
            get { return Enums.FirstOrDefault(x => string.Equals(x.EnumName, key, StringComparison.OrdinalIgnoreCase)) ?? new ArrangementEnum(); }
        }
    }

    [DebuggerDisplay("ArrangementEnum {EnumName}")]
    public class ArrangementEnum
    {
        [XmlAttribute]
        public string EnumName { get; set; }
        [XmlElement("Item")]
        public ArrangementEnumItem[] Items { get; set; }

        public bool Contains(string key)
        {
            // Only Name is compared, ignoring case; Description plays no part.
            return Items.Any(x => string.Equals(x.Name, key,StringComparison.OrdinalIgnoreCase));
        }

    }

    [DebuggerDisplay("ArrangementEnumItem {Name} {Description}")]
    public class ArrangementEnumItem
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public string Description {get;set;}

        [XmlAttribute]
        public string Required { get; set; }
        [XmlAttribute]
        public string Recommended
        {
            get;
            set;
        }
        public ArrangementEnumItem() { }
        public ArrangementEnumItem(AppEnum item)
        {
            Name = item.Name;
            Description = item.Description;
            Recommended = item.attr.Recommended;
            Required = item.attr.Required;
        }

        public override string ToString()
        {
            // The text form is the Description, so it is null when the item has none.
            return Description;
        }
    }
}
