/*
 * Carries the state shared while generating C# source for a compiled class: option flags decoded
 * from CompilerFlags, the generator arguments, the code environment, the output writer, and a map
 * of complex-property creators filled by templates during generation. It also writes comments,
 * braces and regions. A stack of block ids is kept so that every End call must match the id of the
 * most recent Begin. Setting CurrentClass updates the previous-period call in the arguments and
 * picks up the class's group lock section.
 */
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Compiler
{
    public sealed class CodingParameter : IBlockWriter
    {
        public readonly bool TryLocking;
        public readonly bool DataAsProperty;
        public readonly bool ChangelessAsReadonly;
        public readonly bool UseDelegateCode;
        public readonly bool Notify;
        public readonly bool ObeyAttributes;
        public readonly bool UseIDTypeIfPossible;
        public readonly bool CreateIDTypeIfPossible;
        /// <summary>
        /// Creators registered by templates under their member names; names compare
        /// case-insensitively, so "Rate" and "rate" collide.
        /// </summary>
        public readonly Dictionary<string, IComplexPropertyCreator> delegates;
        public readonly CodeGeneratorArguments cga;
        public readonly CodeEnvironment env;
        public readonly IndentedTextWriter writer;
        /// <summary>
        /// Ids of open blocks and regions in nesting order; both kinds share this stack and must
        /// close in reverse order.
        /// </summary>
        private readonly Stack<int> blocks;
        /// <summary>
        /// First GLS section of the current class, or null if the class has none.
        /// </summary>
        public GLS GroupLock { get; private set; }

        public CodingParameter(CodeGeneratorArguments cga,CodeEnvironment env, CompilerFlags flags, IndentedTextWriter writer)
        {
            blocks = new Stack<int>();
            Notify = ((flags & CompilerFlags.Notify) != 0);
            ObeyAttributes = ((flags & CompilerFlags.ObeyAttributes) != 0);
            DataAsProperty = ((flags & CompilerFlags.DataAsProperty) != 0);
            ChangelessAsReadonly = ((flags & CompilerFlags.ChangelessAsReadonly) != 0);
            TryLocking = ((flags & CompilerFlags.TryLocking) != 0);
            UseDelegateCode = ((flags & CompilerFlags.UseDelegateCode) != 0);
            UseIDTypeIfPossible = ((flags & CompilerFlags.UseIDTypeIfPossible) != 0);
            CreateIDTypeIfPossible = ((flags & CompilerFlags.CreateIDTypeIfPossible) != 0);
            delegates = new Dictionary<string, IComplexPropertyCreator>(System.StringComparer.InvariantCultureIgnoreCase);
            this.cga = cga;
            this.env = env;
            this.writer = writer;
            // Starts at the first class of the environment; an empty class list makes First throw.
            CurrentClass = env.classes.First();
        }
        GeneratedClass m_cc;
        public GeneratedClass CurrentClass
        {
            get
            {
                return m_cc;
            }
            // Keeps the previous-period call and GroupLock in step with the chosen class.
            set { m_cc = value;
                cga.PrevPeriodCall = m_cc.PrevPeriod;
                GroupLock = value.Sections.OfType<GLS>().FirstOrDefault();
            }
        }
        public static string TypeName<T>()
        {
            return TypeName(typeof(T));
        }
        public static string TypeName(System.Type t)
        {
            // Nested types are written with dots, so Outer+Inner becomes Outer.Inner, as C# source
            // expects.
            return t.FullName.Replace('+', '.');
        }

        /// <summary>
        /// Writes a comment as // lines, preceded by a header line when source is given; empty
        /// lines of the comment are dropped, and a null or empty comment writes nothing, not even
        /// the header.
        /// </summary>
        public void Comment(string source, string comment)
        {
            if (!string.IsNullOrEmpty(comment))
            {
                if (source != null) writer.WriteLine("// ##### " + source + " #####");
                foreach (var item in comment.Split("\n".ToCharArray(),System.StringSplitOptions.RemoveEmptyEntries))
                {
                    writer.WriteLine("// " + item);
                }
            }
        }

        public void BeginBlock(int block, string line)
        {
            writer.WriteLine(line);
            BeginBlock(block);
        }
        public void BeginBlock(int block)
        {
            writer.WriteLine("{");
            writer.Indent++;
            blocks.Push(block);
        }
        public void EndBlock(int block)
        {
            // The id is popped before the check, so a mismatch leaves the stack shortened and the
            // indent unchanged before throwing.
            if (blocks.Pop() != block) throw new System.InvalidOperationException("block mismatch");
            writer.Indent--;
            writer.WriteLine("}");
        }

        System.IO.TextWriter IBlockWriter.writer
        {
            get { return writer; }
        }

        public void BeginRegion(int block, string name)
        {
            // Regions are written without indentation and do not change the indent level.
            blocks.Push(block);
            writer.WriteLineNoTabs("#region " + name);
        }
        public void EndRegion(int block)
        {
            if (blocks.Pop() != block) throw new System.InvalidOperationException("block mismatch");
            writer.WriteLineNoTabs("#endregion");
        }

    }
}
