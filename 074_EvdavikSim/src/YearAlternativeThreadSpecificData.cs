/*
 * Emits C# source for one member named name of type T and for a nested accessor class, driven by
 * the section names passed through ICodeGenerator.GenerateCode. The Member section writes either a
 * field or a property with a backing field. The Accessor section writes class ACC_name, which
 * reads and writes that member on a provider cast to the class currently being generated; any
 * other section writes nothing. RegisterEnvironment adds the optional dlls to the referenced
 * assemblies of the code environment.
 */
using Evdavik.Compiler;
using Evdavik.Properties;
using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Sim
{

  [DebuggerDisplay("YearAlternativeThreadSpecificData {name}")]
  public class YearAlternativeThreadSpecificData<T> : ICodeGenerator
  {
    protected string name;
    /// <summary>
    /// When this is null, RegisterEnvironment adds no references.
    /// </summary>
    protected string[] dlls = null;
    protected string m_TypeName;

    public YearAlternativeThreadSpecificData(string name)
    {
      this.name = name;
    }

    public YearAlternativeThreadSpecificData(string name, string typename)
    {
      this.name = name;
      this.m_TypeName = typename;
    }

    public YearAlternativeThreadSpecificData(string name, string[] dlls)
    {
      this.name = name;
      this.dlls = dlls;
    }

    /// <summary>
    /// An explicit typename from the constructor wins; otherwise the code name is derived from T.
    /// </summary>
    protected virtual string TypeName()
    {
      if (m_TypeName != null)
      {
        return m_TypeName;
      }
      return CompileParam.CodeTypeName(typeof(T));
    }

    protected virtual void GenerateCode(string section, CodingParameter cp)
    {
      if (section == "Member")
      {
        if (cp.DataAsProperty)
        {
          // With name Rate and type double, this yields private double m_Rate; and public double
          // Rate { get { return m_Rate;} set { m_Rate = value; }}, where the doubled braces in the
          // format string are escapes.
          cp.writer.WriteLine("private {1} m_{0};", name, TypeName());
          cp.writer.WriteLine("{2} {1} {0} {{ get {{ return m_{0};}} set {{ m_{0} = value; }}}}", name, TypeName(), "public");
        }
        else
        {
          cp.writer.WriteLine("{2} {1} {0};", name, TypeName(), "public");
        }
      }

      if (section == "Accessor")
      {
        // cp serves as both the block writer and the coding parameter.
        CreateAccessorFunction(cp, cp);
      }
    }
    /// <summary>
    /// Forwards to the protected virtual method, so subclass overrides also apply through the
    /// interface.
    /// </summary>
    void ICodeGenerator.GenerateCode(string section, CodingParameter cp)
    {
      GenerateCode(section, cp);
    }

    void ICodeGenerator.RegisterEnvironment(CodingParameter cp)
    {
      if (dlls != null)
      {
        foreach (string v in dlls)
        {
          cp.env.referencedassemblies.Add(CodeEnvironment.LocalDll(v));
        }
      }
    }

    protected void CreateAccessorFunction(IBlockWriter bw, CodingParameter cp)
    {
      // Only double members get IMul and IAdd plus the Add and Mul methods; with IsLockable false
      // and IsWriteable true as set here, the class derives from _AccessorBase and always gets
      // setters.
      bool IsValue = (typeof(T) == typeof(double));
      bool IsLockable = false;
      bool IsWriteable = true;

      // Interface type arguments use the code name of T even when TypeName returns an override,
      // while the value casts below use _T.
      var generic_type = Evdavik.Properties.CompileParam.CodeTypeName(typeof(T));
      string _T = TypeName();

      var bases = new List<string>();
      bases.Add(IsWriteable ? "_AccessorBase" : "_ReadOnlyBase");
      bases.Add("IPropertyAccessor<" + generic_type + ">");
      bases.Add("IReadOnlyAccessor<" + generic_type + ">");
      if (IsLockable)
      {
        bases.Add("ILockable");
      }
      if (IsValue)
      {
        bases.Add("IMul"); bases.Add("IAdd");
      }

      // Each BeginBlock number matches its EndBlock call: 80 for the class and 82 for the indexer.
      bw.BeginBlock(80, "public class ACC_" + this.name + " : " + string.Join(", ", bases));

      // Empty, so every generated expression addresses the member itself.
      string subscript = string.Empty;

      bw.writer.WriteLine("public bool Writeable");
      bw.writer.WriteLine("{{ get {{ return {0};}}}}", IsWriteable ? "true" : "false");

      // for PropertyProvider_IAccessor
      bw.writer.WriteLine("public object get_Value(PropertyProvider provider)");
      // For class C and member Rate, this yields { return ((C)provider).Rate;}.
      bw.writer.WriteLine("{{ return (({0})provider).{1}{2};}}", cp.CurrentClass.classname, this.name, subscript);
      if (IsWriteable)
      {
        bw.writer.WriteLine("public void set_Value(PropertyProvider provider, object value)");
        bw.writer.WriteLine("{{ (({0})provider).{1}{2} = (({3})value); }}", cp.CurrentClass.classname, this.name, subscript, _T);
        bw.writer.WriteLine("public void CopyValue(PropertyProvider source, PropertyProvider target)");
        bw.writer.WriteLine("{{ (({0})target).{1}{2} = (({0})source).{1}{2}; }}", cp.CurrentClass.classname, this.name, subscript);
      }

      // perfomance extension
      if (IsValue)
      {
        if (IsWriteable)
        {
          bw.writer.WriteLine("public void Add(PropertyProvider provider, double value)");
          bw.writer.WriteLine("{{ (({0})provider).{1}{2} += value; }}", cp.CurrentClass.classname, this.name, subscript);
          bw.writer.WriteLine("public void Mul(PropertyProvider provider, double value)");
          bw.writer.WriteLine("{{ (({0})provider).{1}{2} *= value; }}", cp.CurrentClass.classname, this.name, subscript);
          bw.writer.WriteLine("public void Mul(PropertyProvider provider, double value, int precision)");
          // The generated overload rounds the product with Math.Round to the given number of
          // decimal places.
          bw.writer.WriteLine("{{ (({0})provider).{1}{2} = Math.Round((({0})provider).{1}{2} * value, precision); }}", cp.CurrentClass.classname, this.name, subscript);
        }
      }

      // typed
      bw.BeginBlock(82, "public " + generic_type + " this[PropertyProvider provider]");
      bw.writer.WriteLine("get {{ return (({0})provider).{1}{2};}}", cp.CurrentClass.classname, this.name, subscript);
      if (IsWriteable)
      {
        bw.writer.WriteLine("set {{ (({0})provider).{1}{2} = ({3})value; }}", cp.CurrentClass.classname, this.name, subscript, _T);
      }
      else
      {
        // Written without format arguments, so its braces are single.
        bw.writer.WriteLine("set{ ReadonlyException(); }");
      }
      bw.EndBlock(82);

      // For member Rate, this yields public string Name { get { return "Rate";} }.
      bw.writer.WriteLine("public string {1} {{ get {{ return \"{0}\";}} }}", this.name, "Name");

      if (IsLockable)
      {
        // lockability
        bw.writer.WriteLine("public void Lock(PropertyProvider provider)");
        bw.writer.WriteLine("{{ (({0})provider).IsLocked_{1} = 1; }}", cp.CurrentClass.classname, this.name);
        bw.writer.WriteLine("public void Unlock(PropertyProvider provider)");
        bw.writer.WriteLine("{{ (({0})provider).IsLocked_{1} = 0; }}", cp.CurrentClass.classname, this.name);
      }

      bw.EndBlock(80);
      bw.writer.WriteLine();
    }
  }
}
