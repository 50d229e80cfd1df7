using System;
using System.Collections.Generic;
using System.IO;
using Evdavik.Properties;
using System.CodeDom.Compiler;


namespace Evdavik.Compiler
{
  /// <summary>
  /// Collects the classes to be emitted into a single namespace.
  /// </summary>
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

  /// <summary>
  /// Adds the using directives and assembly references that the generated source needs in order to
  /// compile.
  /// </summary>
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
      referencedassemblies.Add("netstandard.dll");

      // The project assemblies are resolved next to the running application rather than by bare
      // file name.
      referencedassemblies.Add(LocalDll("Evdavik.Algebra.dll"));
      referencedassemblies.Add(LocalDll("Evdavik.Central.dll"));
      referencedassemblies.Add(LocalDll("Evdavik.Framework.dll"));
    }

    public static string LocalDll(string dllname)
    {
      // RelativeSearchPath is null when no private bin path is set; the base directory is used
      // then.
      return Path.Combine(AppDomain.CurrentDomain.RelativeSearchPath ?? AppDomain.CurrentDomain.BaseDirectory,dllname);
    }
  }
}
