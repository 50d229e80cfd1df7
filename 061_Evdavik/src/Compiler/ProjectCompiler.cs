/*
 * Compiles CompilationFile sources into one library assembly with the CodeDOM C# provider, driven
 * by CompilationOptions flags. Sources are either collected with AddSource and compiled by
 * Generate, or passed straight to Compile. Any compiler error, warnings included since all of
 * Errors is checked, becomes an InvalidOperationException. Its message quotes the source lines
 * around each error, with a marker near the column.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.CSharp;
using System.CodeDom.Compiler;
namespace Evdavik.Compiler
{
	public class ProjectCompiler
	{
		readonly CompilationOptions m_options;
		readonly List<CompilationFile> files=new List<CompilationFile>();
		public ProjectCompiler(CompilationOptions options)
		{
			m_options=options;
		}
		public void AddSource(CompilationFile source)
		{
			files.Add(source);
		}
		public CompilationResults Generate()
		{
			return this.Compile(files.ToArray());
		}
		public static CompilationResults Compile(CompilationOptions options, CompilationFile[] source)
		{
			var pc = new ProjectCompiler(options);
			return pc.Compile(source);
		}
		public CompilationResults Compile(CompilationFile[] source)
		{
			var parameters = new CompilerParameters();
			var flag=m_options.Flags;
			parameters.IncludeDebugInformation = flag.HasFlag(CompilerFlags.IncludeDebug);
			if (flag.HasFlag(CompilerFlags.CompileOptimized)) parameters.CompilerOptions = "/optimize";
			CompilerResults result;
			// Sources are saved before compiling, so they are on disk even when compilation fails.
			if (flag.HasFlag(CompilerFlags.SaveSource))
			{
				foreach (var compilationFile in source) compilationFile.Save();
			}
			// The assembly goes to a file only when SaveAssembly is set and an assembly name is
			// given; otherwise it stays in memory.
			if(flag.HasFlag(CompilerFlags.SaveAssembly) && !string.IsNullOrEmpty(m_options.AssemblyName))
			{
				parameters.GenerateInMemory=false;
				parameters.OutputAssembly=m_options.AssemblyName;
			} else
			{
				parameters.GenerateInMemory=true;
			}
			parameters.ReferencedAssemblies.AddRange(m_options.ReferencedAssemblies);
			parameters.GenerateExecutable = false;
			var provider = new CSharpCodeProvider(new Dictionary<string, string>{{ "CompilerVersion", "v4.0" } });
			result = provider.CompileAssemblyFromSource(parameters, source.Select(x => x.Source).ToArray());
			if (result.Errors.Count > 0)
			{
				// An error's file name is matched against the suffixes ".0.cs", ".1.cs" and so on
				// to find its source index. No match falls back to source 0.
				var exts=Enumerable.Range(0,source.Length).Select(x => string.Format(".{0}.cs",x)).ToArray();
				var sb=new StringBuilder();
				foreach (CompilerError err in result.Errors)
				{
					int nfile=0;
					if(!string.IsNullOrEmpty(err.FileName))
					{if (err.FileName.Length <= 5 ) continue;
					var intIndex=Array.FindIndex(exts, e => err.FileName.EndsWith(e, StringComparison.Ordinal));
					if(intIndex>=0) nfile=intIndex;
					}
					if(sb.Length==0)
					{
						sb.Append("Template Compilation Error "+source[nfile].FileName);
					}
					string[] lines = (source[nfile].Source ?? string.Empty).Split('\n');
					sb.AppendFormat("\n\t{0}", err);
					for (int i = err.Line - 2; i <= err.Line; i++)
					{
						if (i >= lines.Length) break;
						int colu = Math.Max(err.Column - 2, 0);
						// PadRight keeps Insert from failing when the line is shorter than the
						// marker column.
						sb.AppendFormat("\n\t\t{0} : {1}", i + 1, (lines[Math.Max(i, 0)])
							.PadRight(colu).Insert(colu, "¦"));
					}
				}
				throw new InvalidOperationException(sb.ToString());
			}
			return new CompilationResults(result);
		}
	}
}
