/*
 * Builds the nested Expression tree while the character parser walks the input. A stack holds the
 * open expressions, and its top, last, receives new literals. Opening pushes a new expression;
 * closing pops it, checks its kind and appends it to its parent. Each call that takes a skip
 * advances the shared cursor by that many characters, and CloseStream hands back the root.
 */
using System;
using Evdavik.Algebra.Parsing;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Algebra
{
    public class ExpressionTreeBuilder
    {
        protected readonly Stack<Expression> list;
        protected readonly IItemCursor m_cursor;
        protected Expression last;

        public ExpressionTreeBuilder(IItemCursor cursor)
        {
            if (cursor == null) throw new ArgumentNullException();
            m_cursor = cursor;
            list = new Stack<Expression>();
            last = new Expression();
            list.Push(last);
        }


        public IItemCursor ItemCursor {
            get { return m_cursor; }
        }
        
        public void Skip(int length)
        {
            m_cursor.Skip(length);
        }

        public void AddLiteral(int skip, Literal literal)
        {
            Skip(skip);
            last.AddLiteral(literal);
        }
        
        public void AddLiteral(Literal literal)
        {
            last.AddLiteral(literal);
        }

        public void OpenExpression(int skip, Expression expression)
        {
            last = expression;
            list.Push(expression);
            Skip(skip);
        }

        /// <summary>
        /// T checks that the closing bracket matches the opening kind. Because SubScript derives
        /// from Expression, T = Expression accepts either kind, while T = SubScript accepts only a
        /// subscript. The root is never popped here, so an extra closing bracket fails with
        /// cr_braces.
        /// </summary>
        public void CloseExpression<T>(int skip)
        {
            if (list.Count > 1)
            {
                var ex = list.Pop();
                if(!(ex is T))
                    throw new CalcException(CalcResult.cr_braces);
                    
                last = list.Peek();
                last.AddLiteral(ex);
            }
            else
            {
                throw new CalcException(CalcResult.cr_braces);
            }
            Skip(skip);
        }

        /// <summary>
        /// The else belongs to if (Throw). With Throw set, any open bracket fails with cr_braces;
        /// otherwise every open level is closed as a plain Expression before the root is returned.
        /// </summary>
        public Expression CloseStream(bool Throw)
        {
            if(list.Count>1)
                if(Throw)
                    throw new CalcException(CalcResult.cr_braces);
            
                else while (list.Count > 1)
                    this.CloseExpression<Expression>(0);
            
            return list.Pop();
        }

        public override string ToString()
        {
            return string.Join("\n", list.AsEnumerable());
        }
    }
}
