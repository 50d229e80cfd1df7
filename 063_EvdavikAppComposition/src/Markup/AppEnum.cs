/*
 * Describes one class found through an EnumClassAttribute: its name, its display text, its type
 * and the attribute itself. It can also create an instance of that class.
 */
using System;
using Evdavik.Infrastructure.Attributes;
using System.Reflection;

namespace Evdavik.AppComposition.Markup
{
    [System.Diagnostics.DebuggerDisplay("AppEnum {Name} {Description}")]
    public class AppEnum
    {
        public string Name { get; }
        public string Description { get; }
        public Type type { get; }
        public EnumClassAttribute attr { get; }

        public AppEnum(string name, Type type, string Description, EnumClassAttribute attr)
        {
            Name = name;
            this.type = type;
            this.Description = Description;
            this.attr = attr;
        }
        public override string ToString()
        {
            return Description;
        }

        /// <summary>
        /// Looks for a parameterless constructor, public or not, and invokes it. Returns null when
        /// type is null or no such constructor exists.
        /// </summary>
        public object CreateInstance()
        {
            return type?.GetConstructor(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null, Type.EmptyTypes, null)?.Invoke(null);
        }
    }
}
