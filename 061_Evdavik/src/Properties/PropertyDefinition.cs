/*
 * Holds a property's name and full type name for XML serialization. ToTemplate rebuilds a
 * PropertyDataTemplate, resolving the type name case-insensitively and throwing if it cannot be
 * found.
 */
using System;

using System.Xml.Serialization;
using System.Diagnostics;

namespace Evdavik.Properties
{
   [DebuggerDisplay("PropertyDefinition {Name} {Type}")]
   public class PropertyDefinition
   {
      [XmlAttribute("name")]
      public string Name { get; set; }

      [XmlAttribute("type")]
      public string Type { get; set; }

      public PropertyDefinition(PropertyValueTemplate pd)
      {
         Name = pd.Name;
         Type = (pd.DataType.FullName);
      }

      public PropertyDataTemplate ToTemplate()
      {
         return PropertyDataTemplate.Create(Name, System.Type.GetType(Type, true, true));
      }
   }
}
