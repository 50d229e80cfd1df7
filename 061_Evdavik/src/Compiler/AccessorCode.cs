/*
 * Writes the C# source text for generated property classes in three kinds of section: per-property
 * accessor classes with a factory that lists them, interface members that add or sum values taken
 * from another provider, and a cache class that saves and restores double members. Each section
 * first gets RegisterEnvironment, which captures the class template and adds imports or
 * interfaces, and later CreateNamespaceCode or CreateNestedCode writes through the
 * CodingParameter's writer. RegisterEnvironment must run first, because m_template and t are null
 * until it does. CacheCodeSection's CreateNamespaceCode fills the member list that its
 * CreateNestedCode reads, so the cache methods come out empty if the nested code is written first.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Compiler
{

  public class AccessorCode : CodeSection
  {
    public const string SectionName="Accessor";
    /// <summary>
    /// Set by RegisterEnvironment. Synonym and MulCode use it to resolve templates, so it must be
    /// set before any accessor is written.
    /// </summary>
    private IReadonlyTemplate m_template;

    public AccessorCode()
    {
      Name = SectionName;
    }

    public override void RegisterEnvironment(CodingParameter cp)
    {
      m_template = cp.CurrentClass.template;

      // Both accessor interface namespaces are imported so the generated code can name them
      // unqualified; imports is a HashSet, so the same namespace added twice is kept once.
      cp.env.imports.Add(typeof (IPropertyAccessor).Namespace);
      cp.env.imports.Add(typeof(IPropertyAccessor<>).Namespace);
    }

    public override void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
    }


    /// <summary>
    /// When ObeyAttributes is off, every property template gets an accessor. CreateNamespaceCode
    /// runs this test in two passes, and both passes must agree because the array size comes from
    /// the first pass.
    /// </summary>
    private bool TestCreateAccessor(CodingParameter cp, PropertyValueTemplate pvt)
    {
      return !cp.ObeyAttributes || AccessorAttributes.Accessor(pvt);
    }

    /// <summary>
    /// Accessors read and write the synonym's member, while the accessor class and its Name keep
    /// the original template's name.
    /// </summary>
    protected PropertyValueTemplate Synonym(PropertyValueTemplate pvt)
    {
      if (pvt == null) return null;

      return AccessorAttributes.Synonym(pvt, m_template);
    }

    public override void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
      cp.BeginRegion(7,"Accessor Classes");

      CreateAccessorBase(cp, cp.CurrentClass.classname);

      int numaccessors = 0;
      // A single pass: property templates that pass the test get an ACC_ class and are counted,
      // and every other generator writes its own code under the "Accessor" section name.
      foreach (ICodeGenerator gen in generator)
      {
        if (gen is PropertyValueTemplate)
        {
          PropertyValueTemplate pvt = gen as PropertyValueTemplate;

          if (TestCreateAccessor(cp, pvt))
          {
            CreateAccessorFunction(cp, pvt, cp);
            numaccessors++;
          }
        }
        else
        {
          gen.GenerateCode(SectionName, cp);
        }
      }

      cp.writer.WriteLine("public static class Singletons");
      cp.BeginBlock(0);

      cp.writer.WriteLine("public static IEnumerable<IPropertyAccessor> CreateAccessors()");
      cp.BeginBlock(1);

      // The array length is the count from the first pass, and the loop below fills indices 0 to
      // count-1 in the same order. For example, with three templates of which two pass, it writes
      // "new IPropertyAccessor[2]", then list[0] and list[1].
      cp.writer.WriteLine("var list = new IPropertyAccessor[{0}];", numaccessors);

      int counter = 0;
      foreach (PropertyValueTemplate pvt in generator.OfType<PropertyValueTemplate>())
      {
        if (TestCreateAccessor(cp, pvt))
        {
          cp.writer.WriteLine("list[{0}]= new ACC_{1}(); ", counter++, pvt.Name);
        }
      }

      cp.writer.WriteLine("return list;");

      cp.EndBlock(1);
      cp.EndBlock(0);
      cp.EndRegion(7);
    }

    /// <summary>
    /// _AccessorBase holds the ID and builds NotSupportedException messages naming the member and
    /// the class. _ReadOnlyBase supplies set_Value and CopyValue that throw, so read-only accessors
    /// meet the interface without writing those members.
    /// </summary>
    protected void CreateAccessorBase(IBlockWriter cp, string classname)
    {
      cp.BeginBlock(3, "public class _AccessorBase");
      cp.writer.WriteLine("private IDType<Prop> m_id = IDType<Prop>.Empty;");
      cp.writer.WriteLine("public IDType<Prop> ID { get { return m_id; } set { m_id = value; }}");
      // The classname is fixed into the string at generation time, while string.Format and {0} run
      // in the generated code and insert the accessor's Name at runtime.
      cp.writer.WriteLine("protected string MemberDescription { get { return string.Format(\"Member {0} of "+classname+" \", ((IPropertyAccessor)this).Name);}}");
      cp.writer.WriteLine("protected Exception MemberException(string message){ return new NotSupportedException(MemberDescription  + message); }");
      cp.writer.WriteLine("protected Exception ReadonlyException(){ return MemberException(\"is Readonly\"); }");
      cp.EndBlock(3);

      cp.BeginBlock(2,"public class _ReadOnlyBase: _AccessorBase");
      cp.writer.WriteLine("public void set_Value(PropertyProvider provider, object value) { throw ReadonlyException(); }");
      cp.writer.WriteLine("public void CopyValue(PropertyProvider source, PropertyProvider target) { throw ReadonlyException(); }");
      cp.EndBlock(2);

      cp.writer.WriteLine();
    }

    /// <summary>
    /// The suffix written after each member name comes from cp.cga.CodeCalling applied to the
    /// synonym; the default CodeCalling returns an empty string, which gives plain member access.
    /// </summary>
    protected string Calling(PropertyValueTemplate pvt, CodingParameter cp)
    {
      return cp.cga.CodeCalling.Convention(this.Synonym(pvt));
    }

    /// <summary>
    /// Gives a statement to append after each write only when the group lock is a
    /// GroupLockSectionShort; otherwise the suffix is empty.
    /// </summary>
    protected string UnlockDependencies(string key, CodingParameter cp)
    {
      GroupLockSectionShort gls = cp.GroupLock as GroupLockSectionShort;

      if (gls != null)
      {
        return gls.UnlockDependencies(key, cp);
      }

      return string.Empty;
    }

    /// <summary>
    /// Decides writability and the optional interfaces, then writes class ACC_&lt;name&gt; with
    /// value get and set, copy, add, multiply, a typed indexer and Name. Writing is allowed only
    /// when the synonym is Writeable and is neither Changeless nor SteadyConstant.
    /// </summary>
    protected void CreateAccessorFunction(IBlockWriter bw, PropertyValueTemplate pvt, CodingParameter cp) 
    {
      // Add and Mul are offered only for double-typed properties.
      bool bAdd = pvt.DataType == typeof (double);
      PropertyValueTemplate syn = Synonym(pvt);

      bool bLockable = false;
      bool bWritable = syn.Writeable && !AccessorAttributes.Changeless(syn) && !AccessorAttributes.SteadyConstant(syn);


      string type=CompileParam.CodeTypeName(pvt.DataType);

      List<string> interfaces=new List<string>();
      // A non-writable accessor derives from _ReadOnlyBase, which supplies the throwing set_Value
      // and CopyValue.
      interfaces.Add((bWritable)?"_AccessorBase":"_ReadOnlyBase" );
      interfaces.Add("IPropertyAccessor<"+type+">");
      interfaces.Add("IReadOnlyAccessor<"+type+">");


      if (bLockable)
      {
        interfaces.Add("ILockable");
      }

      // IAdd requires a writable property, but IMul does not: a read-only synonym that is not
      // SteadyConstant is multiplied through its parts (see MulCode). Example: a read-only double
      // with AskMul set gets IMul but not IAdd.
      bool bAddAccessor   = bAdd && bWritable  && AccessorAttributes.AskAdd(pvt);
      bool bMulAccessor   = bAdd && AccessorAttributes.AskMul(pvt) && !AccessorAttributes.SteadyConstant(syn);

      if (bAddAccessor)
      {
        interfaces.Add("IAdd");
      }

      if (bMulAccessor)
      {
        interfaces.Add("IMul");
      }

      // The class body opened here is closed by EndBlock(300) at the end of this method.
      bw.BeginBlock(300, string.Format("internal class ACC_{0} : {1}", pvt.Name, string.Join(", ", interfaces)));

      string codingparam=Calling(syn, cp);

      bw.writer.WriteLine("public bool Writeable { get { return "+(bWritable ? "true" : "false") +";}}");

      DebugMark(cp);
      bw.writer.WriteLine("public object get_Value(PropertyProvider provider) ");
      // A non-writable SteadyConstant synonym is read from the generated class's static member,
      // and the provider is ignored.
      if (!bWritable && AccessorAttributes.SteadyConstant(syn))
      {
        bw.writer.WriteLine("{{ return {0}.{1}; /* constant */ }}", cp.CurrentClass.classname, syn.Name);
      }
      else
      {
        // For example, with class Foo, synonym Bar and an empty suffix, this writes "{ return
        // ((Foo)provider).Bar;}".
        bw.writer.WriteLine("{{ return (({0})provider).{1}{2};}}", cp.CurrentClass.classname, syn.Name, codingparam);
      }

      if (bWritable)
      {
        DebugMark(cp);
        bw.writer.WriteLine("public void set_Value(PropertyProvider provider, object value)");
        // The boxed value is cast to the property's type in the generated code, so a value boxed
        // as another type, such as an int for a double, throws InvalidCastException there; the
        // dependency unlock follows the assignment.
        bw.writer.WriteLine("{{ (({0})provider).{1}{2} = (({3})value); {4}}}", cp.CurrentClass.classname, syn.Name, codingparam, pvt.CodeTypeName, this.UnlockDependencies(pvt.Name,cp));

        DebugMark(cp);
        bw.writer.WriteLine("public void CopyValue(PropertyProvider source, PropertyProvider provider)");
        // Source and target are both cast to the generated class, and the synonym's member is
        // copied across.
        bw.writer.WriteLine("{{ (({0})provider).{1}{2} = (({0})source).{1}{2}; {3}}}", cp.CurrentClass.classname, syn.Name, codingparam, this.UnlockDependencies(pvt.Name, cp));
      }
      
      if (bAdd)
      {

        if (bAddAccessor)
        {
          DebugMark(cp);
          bw.writer.WriteLine("public void Add(PropertyProvider provider, double value)");
          bw.writer.WriteLine("{{ (({0})provider).{1}{2} += value; {3}}}", cp.CurrentClass.classname, syn.Name, codingparam, this.UnlockDependencies(pvt.Name, cp));
        }

        if (bMulAccessor)
        {
          DebugMark(cp);
          bw.BeginBlock(302, "public void Mul(PropertyProvider provider, double value)");
          // In these format strings, {1} is the member name, {2} the calling suffix and {3} the
          // unlock statement; the provider has already been cast once into _j.
          MulCode(bw, cp, bWritable, "_j.{1}{2} *= value; {3}", pvt, syn, codingparam);
          bw.EndBlock(302);
          
          
          DebugMark(cp);
          bw.BeginBlock(309, "public void Mul(PropertyProvider provider, double value, int precision)");
          // Math.Round with only a precision rounds halves to even, so 2.5 with precision 0 gives
          // 2.
          MulCode(bw, cp, bWritable, "_j.{1}{2} = Math.Round(_j.{1}{2} * value, precision); {3}", pvt, syn,codingparam);
          bw.EndBlock(309);
        }
      }
      // The typed indexer mirrors get_Value and set_Value without boxing, and a non-writable
      // setter throws ReadonlyException.
      bw.BeginBlock(303, "public " + pvt.CodeTypeName + " this[PropertyProvider provider]");

      DebugMark(cp);
      if (!bWritable && AccessorAttributes.SteadyConstant(syn))
      {
        bw.writer.WriteLine("get {{ return {0}.{1};}}", cp.CurrentClass.classname, syn.Name);
      }
      else
      {
        bw.writer.WriteLine("get {{ return (({0})provider).{1}{2};}}", cp.CurrentClass.classname, syn.Name, codingparam);
      }

      DebugMark(cp);
      if (bWritable)
      {
        bw.writer.WriteLine("set {{ (({0})provider).{1}{2} = value; {3}}}", cp.CurrentClass.classname, syn.Name, codingparam,this.UnlockDependencies(pvt.Name,cp));
      }
      else
      {
        bw.writer.WriteLine("set{ throw ReadonlyException(); }");
      }

      bw.EndBlock(303);

      bw.writer.WriteLine("public string Name { get { return \"" + pvt.Name + "\";}}");

      if (bLockable)
      {
        // Lock and Unlock set the IsLocked_<name> flag only when the class has a GroupLockSection;
        // otherwise the written bodies throw NotImplementedException.
        var locksections = cp.CurrentClass.Sections.OfType<GroupLockSection>();
        if (locksections.Any())
        {
          bw.writer.WriteLine("public void Lock(PropertyProvider provider)");
          bw.writer.WriteLine("{{ (({0})provider).IsLocked_{1} = 1; }}", cp.CurrentClass.classname, syn.Name);
          bw.writer.WriteLine("public void Unlock(PropertyProvider provider)");
          bw.writer.WriteLine("{{ (({0})provider).IsLocked_{1} = 0; }}", cp.CurrentClass.classname, syn.Name);
        }
        else
        {
          bw.writer.WriteLine("public void Lock(PropertyProvider provider)");
          bw.writer.WriteLine("{{ throw new NotImplementedException(); }}", cp.CurrentClass.classname, syn.Name);
          bw.writer.WriteLine("public void Unlock(PropertyProvider provider)");
          bw.writer.WriteLine("{{ throw new NotImplementedException(); }}", cp.CurrentClass.classname, syn.Name);
        }
      }

     bw.EndBlock(300);
    }


    /// <summary>
    /// Writes the attribute with no newline, so it prefixes the member line that follows. It uses
    /// cp.writer; when called from CreateNamespaceCode, bw and cp are the same object.
    /// </summary>
    protected void DebugMark(CodingParameter cp)
    {
      if (cp.Notify)
      {
        cp.writer.Write("[DebugMark(Style=MarkStyle.Accessor)]");
      }
    }

    /// <summary>
    /// For a writable property this writes one statement on the synonym. For a read-only one it
    /// writes one statement per part from SafePrepareMultiply; parts that are not templates are
    /// resolved through m_template, and each part uses its own synonym, suffix and unlock.
    /// </summary>
    protected void MulCode(IBlockWriter bw, CodingParameter cp, bool bWritable, string formatstring, PropertyValueTemplate pvt, PropertyValueTemplate syn, object call)
    {
      bw.writer.WriteLine("var _j = ({0})provider;", cp.CurrentClass.classname);

      if (bWritable)
      {
        bw.writer.WriteLine(formatstring, cp.CurrentClass.classname, syn.Name, call, this.UnlockDependencies(pvt.Name, cp));
      }
      else
      {
        IEnumerable<PropertyValueTemplate> parts = syn.SafePrepareMultiply(m_template).parts.Select(x=> x as PropertyValueTemplate ?? m_template.GetTemplate(x));

        foreach (PropertyValueTemplate part in parts)
        {
          bw.writer.WriteLine(formatstring, cp.CurrentClass.classname, Synonym(part).Name, Calling(part, cp), this.UnlockDependencies(part.Name, cp));
        }
      }
    }
  }

  public class AddFromCodeSection : CodeSection
  {

    public const string SectionName = "AddFrom";

    public AddFromCodeSection()
    {
      Name = SectionName;
    }

    /// <summary>
    /// Set by RegisterEnvironment and used to choose local variable names that no template accessor
    /// already uses.
    /// </summary>
    private IReadonlyTemplate t;


    public override void RegisterEnvironment(CodingParameter cp)
    {
      cp.CurrentClass.AddInterface<IAddFactorizedFrom>();

      t = cp.CurrentClass.template;
    }


    public override void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
      // Only double-typed, writable properties that are not SteadyConstant, not Ignore and not
      // marked NoSum take part.
      if (ParentSection == "Member")
      {
        var list = generator.OfType<PropertyValueTemplate>().Where(pvt=>
          pvt.DataType==typeof(double) && pvt.Writeable 
          && !AccessorAttributes.SteadyConstant(pvt)
          && !AccessorAttributes.Ignore(pvt)
          && !pvt.GetAttribute<bool>(AccessorAttributes.NoSumAttribute)).ToList();


        // The operation text is placed between the target and the source, so "+= _factor*"
        // produces "this.X+= _factor*src.X;". The factorized variants add a _factor parameter.
        CreateMethod("Add", list, cp, cp.CurrentClass.IsPropertyProvider, "+=", false);
        CreateClearMethod(list, cp);
        CreateMethod("InitialSum", list, cp, cp.CurrentClass.IsPropertyProvider, "=", false);

        CreateMethod("Add", list, cp, cp.CurrentClass.IsPropertyProvider, "+= _factor*", true);
        CreateMethod("InitialSum", list, cp, cp.CurrentClass.IsPropertyProvider, "= _factor*", true);
      }
    }

    /// <summary>
    /// Fast path for a source of the same generated class: fields are read directly. Example: "+="
    /// with member A writes "this.A+=src.A;". Empty operations select zeroing instead.
    /// </summary>
    protected void CreateAddFrom2a(IEnumerable<PropertyValueTemplate> list, CodingParameter cp,  string operations)
    {
      string code;
      if (! string.IsNullOrEmpty(operations))
      {
        cp.writer.WriteLine("{0} src = ({0})source;", cp.CurrentClass.classname);

        code = "this.{0}"+operations+"src.{0};";
      }
      else
      {
        code = "this.{0} = 0.0";
      }


      foreach (PropertyValueTemplate pvt in list)
      {
        cp.writer.WriteLine(code, pvt.Name);
      }
    }

    /// <summary>
    /// Slow path that looks each member up by name on the source's template. Underscores are added
    /// to "acc" and "t" until neither names an accessor, so the locals cannot hide members used
    /// unqualified; if "acc" exists, "acc_" is used.
    /// </summary>
    protected void CreateAddFrom2b(IEnumerable<PropertyValueTemplate> list, CodingParameter cp, string operation)
    {
      string acc= "acc";

      while (t.AccessorOf(acc)!=null)
      {
        acc += "_";
      }

      string template = "t";

      while (t.AccessorOf(template) != null)
      {
        template += "_";
      }



      cp.writer.WriteLine("IPropertyAccessor<double> {0};", acc);
      cp.writer.WriteLine("ProviderTemplate {0} = source.Template;", template);

      //each accessor..
      foreach (PropertyValueTemplate pvt in list)
      {
        // Members with an Initialize attribute are skipped here and assigned their expression
        // after all the summing. A member with no accessor on the source template gets null and is
        // left unchanged.
        if (string.IsNullOrEmpty(pvt.GetAttribute<string>(AccessorAttributes.InitializeAttribute)))
        {
          cp.writer.WriteLine("{1}={2}.AccessorOf<double>(\"{0}\");", pvt.Name, acc, template);
          cp.writer.WriteLine("if ({1}!=null) {0} {2} {1}[source];", pvt.Name, acc, operation);
        }

      }

      cp.writer.WriteLine();

      foreach (PropertyValueTemplate pvt in list)
      {
        string value = pvt.GetAttribute<string>(AccessorAttributes.InitializeAttribute);
        if (!string.IsNullOrEmpty(value))
        {
          cp.writer.WriteLine("{0} = {1};", pvt.Name, value);
        }
      }
    }

    /// <summary>
    /// Writes an explicit interface implementation. When the base class derives from
    /// PropertyProvider, a type test picks the fast path and the else branch takes the accessor
    /// path; otherwise only the accessor path is written.
    /// </summary>
    protected void CreateMethod(string method, IEnumerable<PropertyValueTemplate> list, CodingParameter cp, bool CouldBeProvider,  string operation, bool factorized)
    {
      cp.BeginBlock(0, string.Format("void {0}.{1}(PropertyProvider source{2})", factorized ? typeof(IAddFactorizedFrom).FullName : typeof(IAddFrom).FullName, method, factorized ? ", double _factor":string.Empty));

      if (CouldBeProvider)
      {
        cp.BeginBlock(1, "if (source is " + cp.CurrentClass.classname + ")");
        CreateAddFrom2a(list, cp, operation);
        cp.EndBlock(1);

        cp.BeginBlock(2, "else");
      }

      CreateAddFrom2b(list, cp, operation);
        
      if (CouldBeProvider)
      {
        cp.EndBlock(2);
      }

      cp.EndBlock(0);
    }

    protected void CreateClearMethod(IEnumerable<PropertyValueTemplate> list, CodingParameter cp)
    {
      cp.BeginBlock(17, "void " + typeof(IAddFrom).FullName + ".ClearSum()");

      foreach (PropertyValueTemplate pvt in list)
      {
        cp.writer.WriteLine("this.{0} = 0.0;", pvt.Name);
      }

      cp.EndBlock(17);
    }
  }

  public class BackupCode : CodeSection 
  {
    public const string SectionName = "BackupCode";

    public BackupCode()
    {
      Name = SectionName;
    }

    public override void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
      base.CreateNamespaceCode(generator, cp);
    }

    public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
    }

    protected void CreateInternalBackup(IndentedTextWriter writer)
    {
      writer.WriteLine("void IInternalBackup.Backup()");
      writer.WriteLine("{");
      writer.Indent++;
      writer.Indent--;
      writer.WriteLine("}");


      writer.WriteLine("void IInternalBackup.Restore()");
      writer.WriteLine("{");
      writer.Indent++;

      writer.Indent--;
      writer.WriteLine("}");
    }
  }

  public class CacheCodeSection : CodeSection
  {
    /// <summary>
    /// Filled by CreateNamespaceCode and read when the cache methods and fields are written; it is
    /// empty until then.
    /// </summary>
    private readonly List<string> backupitems;

    public const string SectionName = "Cache";

    public CacheCodeSection()
    {
      Name = SectionName;
      backupitems = new List<string>();
    }

    public override void CreateNestedCode(string parentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
      if (parentSection == "Member")
      {
        CreateCache(cp, "Default");
      }
    }

    public override void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
      // Writable double members that are neither Changeless nor SteadyConstant are cached.
      backupitems.AddRange(generator
           .OfType<PropertyValueTemplate>()
           .Where(pvt => pvt.Writeable 
             && pvt.DataType==typeof(double) 
             && !AccessorAttributes.Changeless(pvt) 
             && !AccessorAttributes.SteadyConstant(pvt))
           .Select(pvt=>pvt.Name));


      CreateCacheClass(cp, "Default", cp.CurrentClass.classname);
    }

    /// <summary>
    /// The cache field names equal the member names, so each written statement pairs a member with
    /// its field.
    /// </summary>
    protected void CreateCache(IBlockWriter cp, string name)
    {
      cp.BeginBlock(0, "internal void SaveToCache_"+name+"(Cache_"+name+" cache)");
      for (int i=0;i<backupitems.Count;i++)
      {
        cp.writer.WriteLine("cache.{0} = {0};", backupitems[i]);
      }
      cp.EndBlock(0);

      cp.BeginBlock(1, "internal void RestoreFromCache_" + name + "(Cache_" + name + " cache)");
      for (int i = 0; i < backupitems.Count; i++)
      {
        cp.writer.WriteLine("{0} = cache.{0};", backupitems[i]);
      }
      cp.EndBlock(1);
    }


    /// <summary>
    /// Cache_&lt;name&gt; forwards SaveToCache and RestoreFromCache to the provider's methods and
    /// declares one internal double field for each cached member.
    /// </summary>
    protected void CreateCacheClass(IBlockWriter cp, string name, string classname)
    {
      cp.BeginBlock(2,"public class Cache_"+name+" : ICache");

      cp.writer.WriteLine("public void SaveToCache(PropertyProvider provider)");
      cp.writer.WriteLine("{{ (({0})provider).SaveToCache_{1}(this); }}",classname, name);

      cp.writer.WriteLine("public void RestoreFromCache(PropertyProvider provider)");
      cp.writer.WriteLine("{{ (({0})provider).RestoreFromCache_{1}(this); }}",classname, name);


      for (int i = 0; i < backupitems.Count; i++)
      {
        cp.writer.WriteLine("internal double {0};",backupitems[i]);
      }


      cp.EndBlock(2);

      cp.writer.WriteLine();
    }
  }
}
