/*
 * Holds the namespace and class list for one generated unit. CodeEnvironment adds the using
 * imports and the assembly references that compiling it needs, seeded with System and Evdavik
 * namespaces plus framework and local assemblies. Both are HashSets, so sections can add the same
 * entry repeatedly without duplicates.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Evdavik.Properties;
using System.CodeDom.Compiler;


namespace Evdavik.Compiler
{
  public class GeneratedCode
  {
    public readonly string classnamespace; 

    public readonly List<GeneratedClass> classes;

    public GeneratedCode(string classnamespace)
    {
      this.classnamespace = classnamespace;

      classes = new List<GeneratedClass>();

    }
  }

  public class CodeEnvironment:GeneratedCode
  {
    public readonly HashSet<string> imports;
    public readonly HashSet<string> referencedassemblies;

    public CodeEnvironment(string classnamespace)
      : base(classnamespace)
    {
      imports=new HashSet<string>();
      referencedassemblies = new HashSet<string>();


      imports.Add("System");
      imports.Add("System.Xml");
      imports.Add("System.Linq");
      imports.Add("System.Collections.Generic");
      imports.Add("Evdavik.Algebra");
      imports.Add("Evdavik.Compiler");


      referencedassemblies.Add("mscorlib.dll");
      referencedassemblies.Add("System.dll");
      referencedassemblies.Add("System.Core.dll");
      referencedassemblies.Add("System.Xml.dll");
      // netstandard.dll is given as a full path found by FrameworkDll.
      referencedassemblies.Add(FrameworkDll("netstandard.dll"));

      referencedassemblies.Add(LocalDll("Evdavik.dll"));
      referencedassemblies.Add(LocalDll("Evdavik.dll"));
      referencedassemblies.Add(LocalDll("Evdavik.Framework.dll"));
    }

    /// <summary>
    /// A framework assembly by full path: next to mscorlib, or in its Facades folder (Mono keeps
    /// netstandard.dll there); the bare name when neither exists.
    /// </summary>
    public static string FrameworkDll(string dllname)
    {
      // The folder of the core library that defines object.
      var dir = Path.GetDirectoryName(typeof(object).Assembly.Location);
      foreach (var path in new[] { Path.Combine(dir, dllname), Path.Combine(dir, "Facades", dllname) })
        if (File.Exists(path)) return path;
      return dllname;
    }

    public static string LocalDll(string dllname)
    {
      // The application's relative search path is used when set, otherwise its base directory.
      var path = Path.Combine(AppDomain.CurrentDomain.RelativeSearchPath ?? AppDomain.CurrentDomain.BaseDirectory,dllname);
      // A host (e.g. a test runner) may run from another folder: then the loaded assembly of
      // that file name is taken.
      if (!File.Exists(path))
      {
        // Takes the first non-dynamic loaded assembly whose file name matches without regard to
        // case; if none matches, the missing path is returned unchanged.
        var loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => !a.IsDynamic && !string.IsNullOrEmpty(a.Location)
          && string.Equals(Path.GetFileName(a.Location), dllname, StringComparison.OrdinalIgnoreCase));
        if (loaded != null) return loaded.Location;
      }
      return path;
    }
  }
}
