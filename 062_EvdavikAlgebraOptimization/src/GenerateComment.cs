/*
 * Emits a template's comment attribute during code generation: for the "Member" section it passes
 * the template name and its comment text to the coding parameter. Every other section produces
 * nothing, and registering the environment does nothing.
 */
using Evdavik.Properties;
using Evdavik.Compiler;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace Evdavik.Algebra.Optimization
{
    [DebuggerDisplay("GenerateComment {m_pvt.GetAttribute(Evdavik.Compiler.AccessorAttributes.CommentAttribute)}")]
    public class GenerateComment : ICodeGenerator
    {
        public GenerateComment(PropertyValueTemplate pvt)
        {
            m_pvt = pvt;
        }
        private PropertyValueTemplate m_pvt;
        public void GenerateCode(string section, CodingParameter cp)
        {
            if (section == "Member")
                cp.Comment(m_pvt.Name, m_pvt.GetAttribute<string>(Compiler.AccessorAttributes.CommentAttribute));
        }
        public void RegisterEnvironment(CodingParameter cp)
        { }
    }
}
