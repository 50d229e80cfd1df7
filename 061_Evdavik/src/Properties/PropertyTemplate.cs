/*
 * Holds a named, editable set of property value templates for a provider type, guarded by a lock.
 * Every add, overwrite, remove or Items assignment throws once LockTemplate is set, and
 * CreateProvider(bool) sets it before building a provider. Initialize compiles every value against
 * a CompileParam built from all values and reports all compile errors in one exception.
 * PropertyAdded fires for both new and replaced values, and Items exposes only the data values as
 * PropertyDefinitions for XML.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Algebra;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
   [DebuggerDisplay("PropertyTemplate {Name}")]
   public class PropertyTemplate : ProviderTemplate
   {
      private bool m_LockTemplate;
      private PropertyStorageTemplate m_pst;

      public delegate void PropertyAddedEventHandler(PropertyTemplate sender, PropertyValueTemplate newproperty);
      public event PropertyAddedEventHandler PropertyAdded;

      public PropertyTemplate(Type providerTemplate) : base(providerTemplate) { }
      public PropertyTemplate(Type providerTemplate, string name) : base(providerTemplate, name) { }
      public PropertyTemplate(Type providerTemplate, IEnumerable<PropertyValueTemplate> values) : base(providerTemplate)
      {
         AddValues(values);
      }
      public PropertyTemplate(Type providerTemplate, string name, IEnumerable<PropertyValueTemplate> values) : base(providerTemplate,name)
      {
         AddValues(values);
      }


      /// <summary>
      /// Setting true also sets LockAttributes on every value present, even when already locked.
      /// Setting false unlocks only the template; the values' attributes stay locked.
      /// </summary>
      [XmlIgnore]
      public bool LockTemplate
      {
         get { return m_LockTemplate; }
         set
         {
            if (value != m_LockTemplate)
            {
               m_LockTemplate = value;
            }
            if (value == true)
               foreach (var v in m_properties.Values)
                  v.LockAttributes = true;
         }
      }

      private void CheckLock()
      {
         if (this.LockTemplate)
            throw new InvalidOperationException("PropertyTemplate is Locked");
      }

      /// <summary>
      /// Throws on a null or empty name and on a name already present; the duplicate check uses
      /// m_properties' own comparer.
      /// </summary>
      public void AddValue(PropertyValueTemplate value)
      {
         CheckLock();
         if (string.IsNullOrEmpty(value.Name))
            throw new InvalidOperationException("Property without name provided");
         if (m_properties.ContainsKey(value.Name))
            throw new InvalidOperationException("Property " + value.Name + " already exists");
         AddTemplate(value);
      }

      protected override void AddTemplate(PropertyValueTemplate value)
      {
         base.AddTemplate(value);
         PropertyAdded?.Invoke(this, value);
      }

      public void AddValues(IEnumerable<PropertyValueTemplate> values)
      {
         CheckLock();
         foreach (var pv in values)
            AddValue(pv);
      }

      /// <summary>
      /// Every value is compiled before errors are checked, so a single exception lists all errors,
      /// one per line.
      /// </summary>
      protected void Compile()
      {
         CompileParam cp = CreateCompileParam();

         foreach (PropertyValueTemplate p in GetTemplates())
            p.Compile(cp);

         if (cp.errors.Count > 0)
            throw new InvalidOperationException("Compile Errors\r\n" + string.Join("\r\n", cp.errors.ToArray()));
      }

      public bool CompileToLambda { get; set; }

      /// <summary>
      /// Writable data values that are not changeless become PropertyDataVariable; all others
      /// become PropertyVariable, in the order GetTemplates returns them.
      /// </summary>
      public virtual CompileParam CreateCompileParam()
      {
         List<IVariable> vars = new List<IVariable>();
         foreach (PropertyValueTemplate pv in GetTemplates())
         {
            if (pv is PropertyDataTemplate && pv.Writeable && !pv.Changeless())
               vars.Add(new PropertyDataVariable((PropertyDataTemplate)pv, this));
            else
               vars.Add(new PropertyVariable(pv, this));
         }
         return new CompileParam(vars, new List<string>(), this) { CompileToLambda = CompileToLambda };
      }

      public bool DisableProviderCreation { get; set; }

      /// <summary>
      /// With DisableProviderCreation set, the template can still be built and compiled, but
      /// creating a provider through this overload throws.
      /// </summary>
      protected override PropertyProvider CreateProvider()
      {
         if (DisableProviderCreation == true)
            throw new InvalidOperationException("Provider Creation is disabled " + Name + ", this Template is only intended to use for analysis reasons");
         return base.CreateProvider();
      }

      /// <summary>
      /// Locks the template first, so no value can be added, replaced or removed once a provider
      /// has been made from it.
      /// </summary>
      public override PropertyProvider CreateProvider(bool bInitializeDefault)
      {
         LockTemplate = true;
         return base.CreateProvider(bInitializeDefault);
      }

      /// <summary>
      /// Built on first call from the storable values present then, and reused afterwards.
      /// </summary>
      public override PropertyStorageTemplate GetStorageTemplate()
      {
         return m_pst ?? (m_pst = new PropertyStorageTemplate(GetTemplates().OfType<IStorableProperty>()));
      }

      public override void Initialize()
      {
         Compile();
      }

      /// <summary>
      /// Replaces an existing value by name and carries over the old value's attributes. A
      /// read-only replacement loses the Add and Mul attributes, and a writable double keeps Mul
      /// only if PrepareMultiply returns non-null. The copy comes first, so this clearing wins.
      /// </summary>
      public void OverwriteValue(PropertyValueTemplate value)
      {
         CheckLock();
         if (m_properties.ContainsKey(value.Name) == false)
            throw new InvalidOperationException("Overwrite Value " + value.Name + " does not exist");

         PropertyValueTemplate old = m_properties[value.Name];

         value.CopyAttributesFrom(old);
         if (value.Writeable == false)
         {
            value.ClearAttribute<bool>(AccessorAttributes.AddAttribute);
            value.ClearAttribute<bool>(AccessorAttributes.MulAttribute);
         }
         else if (value.DataType == typeof(double))
         {
            if (value.PrepareMultiply(this) == null)
               value.ClearAttribute<bool>(AccessorAttributes.MulAttribute);
         }
         ReplaceTemplate(value);
      }

      protected override void ReplaceTemplate(PropertyValueTemplate value)
      {
         base.ReplaceTemplate(value);
         PropertyAdded?.Invoke(this, value);
      }

      protected override void RemoveTemplate(string name)
      {
         base.RemoveTemplate(name);
      }

      public void RemoveValue(string name)
      {
         CheckLock();
         RemoveTemplate(name);
      }

      /// <summary>
      /// The getter lists only PropertyDataTemplate values. The setter clears m_properties directly
      /// and re-adds each definition through AddValues, so a null array leaves the template empty;
      /// a definition whose type cannot be resolved throws partway, leaving the earlier ones added.
      /// </summary>
      [XmlElement("item")]
      public PropertyDefinition[] Items
      {
         get { return GetTemplates().OfType<PropertyDataTemplate>().Select(pvt => new PropertyDefinition(pvt)).ToArray(); }
         set
         {
            CheckLock();
            m_properties.Clear();
            if (value != null)
               AddValues(value.Select(pd => pd.ToTemplate()));
         }
      }
   }

   /// <summary>
   /// Takes the provider type from T.
   /// </summary>
   public class PropertyTemplate<T> : PropertyTemplate where T : PropertyProvider
   {
      public PropertyTemplate() : base(typeof(T)) { }
      public PropertyTemplate(string name) : base(typeof(T),name) { }
      public PropertyTemplate(IEnumerable<PropertyValueTemplate> values) : base(typeof(T), values) {}
      public PropertyTemplate(string name,IEnumerable<PropertyValueTemplate> values) : base(typeof(T), name, values) { }
   }
}
