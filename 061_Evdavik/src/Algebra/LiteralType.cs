/*
 * Base class of parse-tree nodes. A set of style bits classifies each node as an operand, an
 * operator, a separator or a kind of number. Subclasses implement TypeChecking to push the
 * operators for a requested result type onto an OpStack.
 */
using System;

namespace Evdavik.Algebra
{
    public abstract class Literal
    {
        #region Types 

        /// <summary>
        /// Number kinds nest: Float includes the Number bit and Exponent includes Float, so
        /// IsNumber holds for each of them, while Ordinal adds a bit to Number without the Float
        /// bit.
        /// </summary>
        [Flags]
        public enum LiteralType
        {
            NONE = 0,
            OPERAND = 1,
            OPERATOR = 1 << 1,
            PUREOPERATOR = 1 << 2,
            EXPRESSION = 1 << 3,
            PUREFUNCTION = 1 << 5,
            LISTSEPARATOR = (1 << 8),
            STRINGONLY = (1 << 9),
            SUBSCRIPT = 1 << 10,
            Number = 1 << 12,
            Float = Number | (1 << 13),
            Exponent = Float | (1 << 14),
            Ordinal = Number | (1 << 14),
            NumberMask = Number | Exponent | Exponent,
        }

        #endregion Types

        
        #region Public Methods
        /// <summary>
        /// Returns whether the node can yield the requested type; on success its operators have
        /// been pushed onto the stack.
        /// </summary>
        public abstract bool TypeChecking(Type requested, bool precompute, OpStack operations);

        protected Literal(LiteralType style) { Style = style; }
        #endregion Public Methods

        #region Public Properties

        public bool IsOperand { get { return (Style & LiteralType.OPERAND) != 0; } }

        /// <summary>
        /// Needs both the PUREOPERATOR and the OPERATOR bit; PUREOPERATOR alone is not enough.
        /// </summary>
        public bool IsPureOperator { get { return (Style & (LiteralType.PUREOPERATOR | LiteralType.OPERATOR)) == (LiteralType.PUREOPERATOR | LiteralType.OPERATOR); } }

        public bool IsOperator { get { return (Style & LiteralType.OPERATOR) != 0; } }

        public bool IsExpression { get { return (Style & LiteralType.EXPRESSION) != 0; } }

        public bool IsListSeparator { get { return (Style & LiteralType.LISTSEPARATOR) != 0; } }

        public bool IsSubscript { get { return (Style & LiteralType.SUBSCRIPT) != 0; } }

        public bool IsStringOnly { get { return (Style & LiteralType.STRINGONLY) != 0; } }

        public bool IsPureFunction { get { return (Style & LiteralType.PUREFUNCTION) != 0; } }

        public bool IsNumber { get { return (Style & LiteralType.Number) != 0; } }

        /// <summary>
        /// Requires the Number bit with the Float bit clear, so it does not hold for Float and Exponent.
        /// </summary>
        public bool IsIntNumber { get { return (Style & LiteralType.Float) == LiteralType.Number; } }

        #endregion Public Properties

        /// <summary>
        /// Leaf nodes return themselves; Operator overrides this to rebuild its operands.
        /// </summary>
        public virtual Literal ParsePrecedence() { return this; }

        public LiteralType Style { get; set; }
    }
}
