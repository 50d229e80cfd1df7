/*
 * Wraps another template as a read-only view: each source value is copied with CreateReadonlyCopy
 * and marked changeless. Providers come only from CreateReadonlyCopy, which copies values by name
 * from an existing provider. The TargetType constructor leaves out every value whose name matches
 * a public member of TargetType.
 */
using System;
using System.Linq;

using Evdavik.Algebra;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
   public class ReadonlyTemplate : ProviderTemplate, ITemplateWrapper
   {
      public ReadonlyTemplate(ProviderTemplate Source) : base(Source.ProviderType, "Readonly version of " + Source.Name)
      {
         SourceTemplate = Source;
         foreach (var src in Source.GetTemplates())
            AddValue(src.CreateReadonlyCopy()).SetAttribute<bool>(AccessorAttributes.ChangelessAttribute, true);
      }

      public ReadonlyTemplate(ProviderTemplate Source, Type TargetType) : base(Source.ProviderType, "Readonly version of " + Source.Name)
      {
         SourceTemplate = Source;
         Name = "Readonly version of " + Source.Name;
         foreach (var src in Source.GetTemplates())
         {
            if (TargetType.GetMember(src.Name).Length == 0)
               AddValue(src.CreateReadonlyCopy()).SetAttribute<bool>(AccessorAttributes.ChangelessAttribute, true);
         }
      }
      /// <summary>
      /// Writes straight into m_properties rather than through AddTemplate, and returns the value
      /// so the caller can set attributes in the same expression.
      /// </summary>
      protected PropertyValueTemplate AddValue(PropertyValueTemplate value)
      {
         if (string.IsNullOrEmpty(value.Name))
            throw new InvalidOperationException("Property without name provided");
         if (m_properties.ContainsKey(value.Name))
            throw new InvalidOperationException("Property " + value.Name + " already exists");
         m_properties.Add(value.Name, value);
         return value;
      }

      /// <summary>
      /// Ordinary provider creation is blocked; CreateReadonlyCopy calls base.CreateProvider(false)
      /// to get past this override.
      /// </summary>
      public override PropertyProvider CreateProvider(bool bInitializeDefault)
      {
         throw new NotSupportedException("CreateProvider is not implemented, use CreateReadonlyCopyOf instead");
      }

      public PropertyProvider CreateReadonlyCopy(PropertyProvider source)
      {
         // source.CreateCopy(this) would hand a read-only wrapper straight back here (endless
         // recursion); the copy is made value by value as in ProviderTemplate.CreateCopy.
         var target = base.CreateProvider(false);
         foreach (PropertyValueTemplate t in GetTemplates())
         {
            // Values are matched by name; one with no counterpart in the source's template keeps
            // what base.CreateProvider gave it.
            var s = source.Template.GetTemplate(t.Name);
            if (s != null) t.set_Value(target, s.get_Value(source));
         }
         return target;
      }

      PropertyStorageTemplate m_pst;
      // Storage for the copied (data) values, as in PropertyTemplate.
      public override PropertyStorageTemplate GetStorageTemplate() => m_pst ?? (m_pst = new PropertyStorageTemplate(GetTemplates().OfType<IStorableProperty>()));

      public bool IsReadonly => true;
   }
}
