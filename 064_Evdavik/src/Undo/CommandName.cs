using System;
using System.Collections.Generic;

namespace Evdavik.Undo
{
    /// <summary>
    /// CommandName support a string based lookup with optional arguments for
    /// the purpose of providing alternative labels.
    /// </summary>
    /// <remarks>
    /// <code>
    ///   new CommandName("BoldGlyph", true);
    ///   new CommandName("ChangeDockStackPosition", m_name);
    /// </code>
    /// </remarks>
    public class CommandName
    {
        /// <summary>
        /// An unlabeled command name.
        /// </summary>
        /// <param name="internalName">The input name is used to perform a lookup and is used for debug purposes.  In production, if a label is not found the name is the label.</param>
        public CommandName(string internalName)
        {
            m_genericName = internalName;
        }

        /// <summary>
        /// A labeled command name with 1 optional argument
        /// </summary>
        /// <param name="internalName">The input name is used to perform a lookup and is used for debug purposes.  In production, if a label is not found the name is the label.</param>
        /// <param name="arg1">A .Net string.Format argument additional names can be supplied</param>
        public CommandName(string internalName, object arg1) :this(internalName)
        {
            m_arg1 = arg1;
        }

        public CommandName(string internalName, object arg1, object arg2) :this(internalName, arg1)
        {
            m_arg2 = arg2;
        }

        /// <summary>
        /// A registered label is used as a String.Format pattern with up to two arguments; a null
        /// argument formats as empty.
        /// </summary>
        public string Label { get {
                string label;
                if (NameToLabel.TryGetValue(m_genericName, out label))
                    return  String.Format( label ,m_arg1, m_arg2);
                
                // With no registered label, the name and arguments are joined in angle brackets,
                // so ("Edit", 3) gives "<Edit3>".
                return "<" + m_genericName + m_arg1 + m_arg2 + ">";
        } }
        public string InternalName { get { return m_genericName; } }
        
        // Simple lookup table.

        public static Dictionary<string, string> NameToLabel;
        
        /// <summary>
        /// Lookups ignore case under the invariant culture, so "boldglyph" finds a label registered
        /// as "BoldGlyph".
        /// </summary>
        static CommandName()
        {
            NameToLabel = new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
        }

        string m_genericName;
        object m_arg1, m_arg2;
    }
}
