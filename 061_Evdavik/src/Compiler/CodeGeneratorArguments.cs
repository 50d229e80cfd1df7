/*
 * Bundles what expression code generation needs: the target-language formatter, an operator stack,
 * and replaceable hooks for previous-period calls and for the suffix written after member names.
 * By default that suffix is empty.
 */
using System.Collections.Generic;
using Evdavik.Algebra;
using Evdavik.Algebra.Formatter;

namespace Evdavik.Compiler
{
  public class CodeCalling: ICodeCalling
  {
    public string Convention(object callee) { return string.Empty;}
  }

  public class CodeGeneratorArguments
  {
    public readonly Stack<ExOperator> stack;
    public readonly LanguageFormatter language;


    public IPrevPeriodCall PrevPeriodCall { get; set; }
    public ICodeCalling CodeCalling { get; set; }=new CodeCalling();

    public CodeGeneratorArguments(LanguageFormatter formatter)
    {
      language = formatter;
      stack = new Stack<ExOperator>();
    }

    public CodeGeneratorArguments(LanguageFormatter formatter, IEnumerable<ExOperator> operations)
    {
      language = formatter;

      // The stack pushes items in enumeration order, so the last one is on top: [a, b, c] pops c
      // first.
      stack = new Stack<ExOperator>(operations);
    }
  }
}
