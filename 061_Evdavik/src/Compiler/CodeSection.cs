/*
 * Base for a named part of a generated class: RegisterEnvironment prepares state,
 * CreateNamespaceCode writes namespace-level code, and CreateNestedCode, which every subclass must
 * supply, writes code inside a parent section. The first two do nothing by default.
 */
using System.Collections.Generic;



namespace Evdavik.Compiler
{
  public abstract class CodeSection
  {
    public string Name { get; set; }

    public virtual void CreateNamespaceCode(IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
    }

    public virtual void RegisterEnvironment(CodingParameter cp)
    {
    }

    public abstract void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp);

    /// <summary>
    /// Passes the parent section name to every generator, in order.
    /// </summary>
    protected void GenerateCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
    {
      foreach (ICodeGenerator gen in generator)
      {
        gen.GenerateCode(ParentSection, cp);
      }
    }

  }
}
