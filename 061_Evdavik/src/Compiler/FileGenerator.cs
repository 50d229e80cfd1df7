/*
 * Turns a CodeEnvironment into C# source text. Generate sets up an in-memory writer and calls
 * GenerateCode. GenerateCode first lets every class's generators and sections register with a
 * shared CodingParameter. It then writes the using lines, opens the namespace block and asks each
 * section of each class to emit its code. While a class is emitted, its template (when present)
 * decides through TemplateCallingConventions whether a member reference is followed by "()". The
 * CodingParameter built in GenerateCode stays in a field afterwards, and ComplexProperties reads
 * it.
 */
using System.CodeDom.Compiler;
using System.IO;
using System.Text;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
	public class FileGenerator
	{
        public class TemplateCallingConventions : ICodeCalling
        {
            private readonly IReadonlyTemplate template;

            public TemplateCallingConventions(IReadonlyTemplate t)
            {
                template = t;
            }
            public IReadonlyTemplate Template { get { return template; } }

            /// <summary>
            /// Resolves callee to a PropertyValueTemplate before deciding. A PropertyVariable is
            /// replaced by its template, and when a template is set, a string or
            /// PropertyAccessorTemplate is looked up by name. A method member gives "()", a
            /// variable gives "()" only if CallWithParenthesis is set, and anything else gives an
            /// empty string.
            /// </summary>
            public string Convention(object callee)
            {
                if (callee is PropertyVariable)
                    callee = ((PropertyVariable)callee).Template;

                if (template != null)
                {
                    if (callee is string)
                        callee = template.GetSafeTemplate((string)callee);
                    else if (callee is PropertyAccessorTemplate)
                        callee = template.GetSafeTemplate(((PropertyAccessorTemplate)callee).Name);
                }

                PropertyValueTemplate ivt = callee as PropertyValueTemplate;
                if (ivt != null)
                {
                    var type = ivt.CompiledMemberType();
                    switch (type)
                    {
                        case CompiledMemberType.method:
                            return "()";
                        case CompiledMemberType.variable:
                            if (ivt.CallWithParenthesis)
                                return "()";
                            else
                                return string.Empty;
                    }
                }
                return string.Empty;
            }
        }
        readonly CodeEnvironment env;
        readonly CompilerFlags m_flags;
        CodingParameter param;
        CodeGeneratorArguments cga;
        readonly CompilerOptions m_options;


        public FileGenerator(CodeEnvironment env, CompilerOptions options)
        {
            this.env = env;
            this.m_flags = options.flags;
            this.m_options = options;
        }

        /// <summary>
        /// Reads the delegates of the CodingParameter created by the latest GenerateCode run, so
        /// Generate must have been called first.
        /// </summary>
        public System.Collections.Generic.Dictionary<string, IComplexPropertyCreator> ComplexProperties
        {
            get { return param.delegates; }
        }

        private void GenerateCode(IndentedTextWriter writer)
        {
            cga = new CodeGeneratorArguments(new Algebra.Formatter.CSharpFormatter());
            param = new CodingParameter(cga, env, m_flags, writer);

            // Registration runs for all classes before anything is written, because registering
            // can add sections, imports and referenced assemblies that the output steps below must
            // already see.
            foreach (var c in param.env.classes)
            {
                if (c.PrevPeriod == null)
                    c.PrevPeriod = new PrevPeriod(false);

                param.CurrentClass = c;
                foreach (var v in c.generators)
                {
                    v.RegisterEnvironment(param);
                }

                foreach (var v in c.Sections)
                {
                    v.RegisterEnvironment(param);
                }
            }

            foreach (var i in param.env.imports)
                writer.WriteLine("using {0};", i);

            writer.WriteLine();

           
            param.BeginBlock(1, "namespace " + param.env.classnamespace);

            var oldconvention = param.cga.CodeCalling;

            foreach (var c in param.env.classes)
            {
                param.CurrentClass = c;

                // Classes without a template keep the convention the CodeGeneratorArguments came
                // with, and that convention is put back after the loop.
                param.cga.CodeCalling = c.template == null ? oldconvention : new TemplateCallingConventions(c.template);

                foreach (var v in param.CurrentClass.Sections)
                {
                    try
                    {
                        v.CreateNamespaceCode(param.CurrentClass.generators, param);
                    }
                    catch (System.Exception e)
                    {
                        // Wraps the failure with the class and section names and keeps the
                        // original as the inner exception.
                        throw new System.InvalidOperationException("Error in GenerateCode for Class " + c.classname + " in Section " + v.Name, e);
                    }
                }   
            }
            param.cga.CodeCalling = oldconvention;

            param.EndBlock(1);

            writer.Flush();
        }

        public string Generate()
        {
            StringBuilder sb = new StringBuilder();
            StringWriter o = new StringWriter(sb);
            IndentedTextWriter writer = new IndentedTextWriter(o);
            // Forces CRLF line endings in the generated text regardless of the platform default.
            writer.NewLine = "\r\n";

            GenerateCode(writer);

            writer.Close();
            o.Close();
            return sb.ToString();
        }


    }
}
