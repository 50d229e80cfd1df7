/*
 * Describes one class to generate: its name, base type, template, interface names, named code
 * sections and the code generators that feed them. Sections are keyed by name without regard to
 * case. AddSection throws on a duplicate name, while AddSectionIfNotPresent calls its creator only
 * when the name is missing. Generators keep their insertion order, and DefaultGenerators appends
 * each template entry that is not Ignore and not already present, doing nothing while template is
 * null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;

using Evdavik.Conversion;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
  [DebuggerDisplay("GeneratedClass {classname} sections:{sections.Count} interfaces:{interfaces.Count} generators:{generators.Count}")]
  public class GeneratedClass
  {
    public readonly string classname;
    public readonly Type baseclass;
    /// <summary>
    /// A HashSet, so an interface added twice is listed once; entries are type-name text.
    /// </summary>
    private readonly HashSet<string> interfaces;
    public IEnumerable<string> Interfaces { get { return interfaces; } }

    public IReadonlyTemplate template { get; set; }

    private readonly Dictionary<string, CodeSection> sections;
    private readonly List<ICodeGenerator> m_generators;
    public IEnumerable<ICodeGenerator> generators { get { return m_generators; } }

    public IPrevPeriodCall PrevPeriod { get; set; }
    public Action<ProviderTemplate> PostCompilationAction { get; set; }

    public GeneratedClass(string classname, Type baseclass)
    {
      this.classname = classname;
      this.baseclass = baseclass;

      interfaces = new HashSet<string>();
      m_generators = new List<ICodeGenerator>();
      // Case-insensitive keys, so "Cache" and "cache" are the same section.
      sections = new Dictionary<string, CodeSection>(StringComparer.InvariantCultureIgnoreCase);
    }

    public void AddSection(CodeSection section)
    {
      if (section == null) throw new ArgumentNullException("section");
      if (string.IsNullOrEmpty(section.Name)) throw new ArgumentNullException("section.name");
      sections.Add(section.Name, section);
    }

    public bool AddSectionIfNotPresent(string name, Func<CodeSection> creator)
    {
      if (!sections.ContainsKey(name))
      {
        AddSection(creator());
        return true;
      }
      return false;
    }

    public void AddGenerator(ICodeGenerator generator)
    {
      // Only this overload rejects a PropertyAccessorTemplate; the list overload adds without the
      // check.
      if (generator is PropertyAccessorTemplate)
      {
        throw new InvalidOperationException("you have assigned a template with accessors");
      }

      m_generators.Add(generator);
    }

    public bool RemoveGenerator(ICodeGenerator generator)
    {
      return m_generators.Remove(generator);
    }

    public void AddGenerator(IEnumerable<ICodeGenerator> generator)
    {
      m_generators.AddRange(generator);
    }

    public bool HasSection(string name)
    {
      return sections.ContainsKey(name);
    }

    public IEnumerable<CodeSection> Sections
    {
      get { return sections.Values; }
    }

    public T Section<T>() where T : CodeSection
    {
      // Returns the first section of type T, or null when there is none.
      return sections.Values.OfType<T>().FirstOrDefault();
    }

    public void AddInterface(Type interfaceType, bool skipIfImplementedInBaseClass = true)
    {
      if (!interfaceType.IsInterface)
      {
        throw new InvalidOperationException();
      }

      // When requested, the interface is left out if IsBaseOf reports that the base class already
      // has it.
      if (skipIfImplementedInBaseClass && interfaceType.IsBaseOf(baseclass))
      {
        return;
      }

      interfaces.Add(CodingParameter.TypeName(interfaceType));
    }

    public void AddInterface<T>(bool skipIfImplementedInBaseClass = true)
    {
      AddInterface(typeof(T), skipIfImplementedInBaseClass);
    }

    public void AddInterface(string name)
    {
      interfaces.Add(name);
    }

    public void DefaultGenerators()
    {
      if (template != null)
      {
        AddGenerator(template.GetTemplates()
          .Where(pvt => !AccessorAttributes.Ignore(pvt) && !generators.Contains(pvt)));
      }
    }

    /// <summary>
    /// IsSubclassOf is false when the base class is PropertyProvider itself, so this is true only
    /// for classes derived from it.
    /// </summary>
    public bool IsPropertyProvider { get { return this.baseclass.IsSubclassOf(typeof(PropertyProvider)); } }
  }
}
