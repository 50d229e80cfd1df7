/*
 * Tracks member names, compared without regard to case, that generated code may read from the
 * previous period, and writes those reads. Register must come before Call for each name. Call
 * throws for an unregistered name or any index other than -1, and otherwise returns "_pred_." plus
 * the name and suffix, so "Sales" with an empty suffix gives "_pred_.Sales".
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using Evdavik.Algebra.Formatter;

namespace Evdavik.Compiler
{
  public class PrevPeriod: IPrevPeriodCall, IEnumerable<string>
  {
    public readonly bool bAssumeVorjahrNotEmpty;
    private readonly HashSet<string> memberreferences;

    public PrevPeriod(bool bAssumeVorjahrNotEmpty=false)
    {
      memberreferences = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
      this.bAssumeVorjahrNotEmpty = bAssumeVorjahrNotEmpty;
    }


    public string Call(LanguageFormatter language, string name, int index, string callingconvention)
    {
      if (index!=-1)
      {
        throw new ArgumentException("index must be -1");
      }

      if (! memberreferences.Contains(name))
      {
        throw new ArgumentException("unregistered membername "+name);
      }

      return "_pred_." + name+callingconvention;
    }

    public void Register(string name)
    {
      memberreferences.Add(name);
    }

    public IEnumerator<string> GetEnumerator()
    {
      return memberreferences.GetEnumerator();
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
      return memberreferences.GetEnumerator();
    }

    public bool Contains(string member)
    {
      return memberreferences.Contains(member);

    }

  }

}
