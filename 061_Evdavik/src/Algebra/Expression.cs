/*
 * Parse-tree node that holds the flat sequence of literals read at one bracket level.
 * ParsePrecedence folds that sequence into a single operand by binding operators and functions to
 * their neighbours, one precedence value at a time from 0 upward. The precedence values present
 * are collected into a bit mask during the first pass. CreateParamList turns a comma-separated
 * bracket content into the arguments of a function, and SubScript is an Expression flagged
 * SUBSCRIPT.
 */
#region Using

using System;
using System.Linq;
using Evdavik.Compiler;
using System.Collections.Generic;
using System.Reflection.Emit;

#endregion

namespace Evdavik.Algebra.Parsing
{
    /// <summary>
    /// Standard implementation of a <c>Expression</c>
    /// </summary>
    /// <remarks>
    /// It can contain a list of operands
    /// </remarks>
    public class Expression : Literal
    {
        protected readonly List<Literal> m_list;

        public Expression() : base(LiteralType.OPERAND | LiteralType.EXPRESSION)
        {
            m_list=new List<Literal>();
        }

        public override string ToString()
        {
            return string.Format("Expression; Items:{0}, Style={1}{2}",
                m_list.Count,
                Style, string.Join(string.Empty, m_list.Select(x => "\r\n    " + x.ToString()))
            );
        }

        public void AddLiteral(Literal literal)
        {
            m_list.Add(literal);
        }

        public override bool TypeChecking(Type requested, bool precompute, OpStack operations)
        {
            return false;   //Expression can also be a set, which is not typed at all
        }

        /// <summary>
        /// prec is a bit mask of precedence values still to process, and bit 0 always stands for
        /// testprec because each pass shifts it right once. During pass 0 every operator and
        /// function sets its own bit. With precedences 2 and 4, prec becomes 10101 in binary;
        /// passes 1 and 3 see a clear bit and skip, passes 2 and 4 bind, and the loop ends when
        /// prec reaches 0.
        /// </summary>
        private void InternalParsePrecedence()
        {
            int prec=1;
            int testprec=0;

            while(prec>0)
            {
                if((prec & 1)!=0)
                {
                    for(int p=0;p<Count;p++)
                    {
                        Literal lit=m_list[p];
                        
                        if(lit.IsPureOperator)
                        {
                            Operator o=lit as Operator;
                            if (o == null)
                                throw new InvalidProgramException();
                            int litprec=o.Precedence;

                            if(testprec==0)
                                prec |= 1 << litprec;

                            if(litprec==testprec)
                            {
                                if (p+1==Count)
                                    throw new CalcException(CalcResult.cr_missingop_after, o.Name);

                                // A right neighbour that is not an operand is allowed only if it
                                // is + or - followed by an operand. That sign absorbs the operand
                                // and becomes a unary operand itself, so "2 * - 3" binds * to -3.
                                Literal oppp=m_list[p+1];
                                if(!oppp.IsOperand)
                                {
                                    bool error=true;

                                    if(oppp.IsPureOperator)
                                    {
                                        Operator nop=(Operator)oppp;
                                        string opn=nop.Name;
                                        if(opn=="-" || opn=="+")
                                        {
                                            if(p+2<Count)
                                            {
                                                Literal op2=m_list[p+2];
                                                if(op2.IsOperand)
                                                {
                                                    nop.AddOp(op2);
                                                    m_list.RemoveAt(p+2);
                                                    oppp.Style=LiteralType.OPERAND | LiteralType.OPERATOR;
                                                    nop.SetOperator(opn=="-" ? Operator.MinusFunction : Operator.PlusFunction);
                                                    error=false;
                                                }
                                            }
                                        }
                                    }

                                    if(error)
                                    {
                                        throw new CalcException(CalcResult.cr_wrongoperand_after, o.Name);
                                    }
                                }
                                //Operator Read
                                o.Style=LiteralType.OPERAND | LiteralType.OPERATOR;
                                // A binary operator also takes its left neighbour. At the start of
                                // the list, or after a non-operand, only + and - are accepted, and
                                // they are turned into unary signs, as in "-3".
                                if(o.MinOpCount==2)
                                {
                                    if(p<=0)
                                    {
                                        string opn=o.Name;
                                        if(opn=="-")
                                            o.SetOperator(Operator.MinusFunction);
                                        else if(opn=="+")
                                            o.SetOperator(Operator.PlusFunction);
                                        else
                                            throw new CalcException(CalcResult.cr_missingop_before, o.Name);
                                    }
                                    else
                                    {
                                        Literal oppm=m_list[p-1];
                                        if(!oppm.IsOperand)
                                        {
                                            string opn=o.Name;
                                            if(opn=="-")
                                                o.SetOperator(Operator.MinusFunction);
                                            else if(opn=="+")
                                                o.SetOperator(Operator.PlusFunction);
                                            else
                                                throw new CalcException(CalcResult.cr_wrongoperand_before, o.Name);
                                        }
                                        else
                                        {
                                            o.AddOp(oppm);
                                            // Removing the left operand shifts the operator down
                                            // one slot, so p is lowered to keep pointing at it.
                                            m_list.RemoveAt(--p);
                                        }
                                    }
                                }
                                
                                // The operator node replaces its slot and the list shrinks, so the
                                // loop continues with the literal that followed the right operand.
                                o.AddOp(oppp);                                  //Add two operands to operator
                                m_list.RemoveAt(p+1);                           //Remove one parsed Operand
                                m_list[p]=o.ParsePrecedence();                    //Set other Operand as parsed
                            }
                        }
                        else if(lit.IsPureFunction)
                        {
                            // A subscript function first takes the next literal as its subscript.
                            // A following bracket expression is parsed and becomes its argument
                            // list, and empty brackets are simply dropped when the function takes
                            // no arguments.
                            Operator f=(Operator)lit;
                            int litprec=f.Precedence;
                            if(testprec==0)
                                prec |= 1 << litprec;

                            if(litprec==testprec)
                            {
                                if(lit.IsSubscript)
                                {
                                    if(p+1>=Count)
                                        throw new CalcException(CalcResult.cr_missingop_after, f.Name);
                                    f.AddOp(m_list[p+1]);
                                    m_list.RemoveAt(p+1);
                                }

                                if(p+1>=Count)
                                {
                                    if (f.MinOpCount > 0 )
                                        throw new CalcException(CalcResult.cr_missingop_after, f.Name);
                                }
                                else
                                {
                                    Literal olit=m_list[p+1];       //Klammer?
                                    if(olit.IsExpression)
                                    {
                                        Expression arg=(Expression)olit;
                                        if (arg.IsEmpty && f.MaxOpCount == 0)
                                        {
                                            m_list.RemoveAt(p + 1); //remove empty braces
                                        }
                                        else
                                        {
                                            arg.InternalParsePrecedence();
                                            m_list.RemoveAt(p + 1);
                                            arg.CreateParamList(f);
                                        }
                                    }
                                    else if (f.MinOpCount > 0)
                                    {
                                        throw new CalcException(CalcResult.cr_missing_arguments, f.Name);
                                    }
                                }

                                // Once bound, the function counts as an operand for operators at
                                // later passes.
                                f.Style=LiteralType.OPERAND;
                            }
                        }
                        else
                        {
                            // Operands and nested expressions are folded recursively, once, in
                            // pass 0.
                            if(testprec==0)
                                m_list[p]=lit.ParsePrecedence();
                        }
                    }
                }
                testprec++;
                prec >>= 1;
            }
        }

        /// <summary>
        /// After folding, exactly one literal must remain: "2 3" leaves two and fails with
        /// cr_syntax. That literal is removed from the list and returned.
        /// </summary>
        public override Literal ParsePrecedence()
        {
            InternalParsePrecedence();
            if (Count != 1)
                throw new CalcException(CalcResult.cr_syntax);

            Literal ret = m_list[0];
            m_list.RemoveAt(0);
            return ret;
        }

        public int Count {
            get { return m_list.Count; }
        }

        public IEnumerable<Literal> Items
        {
            get { return m_list; }
        }

        public bool IsEmpty
        {
            get { return m_list.Count==0; }
        }

        /// <summary>
        /// The items alternate between argument and separator, so n must be odd and there are n/2 +
        /// 1 arguments: "a , b , c" has n = 5 and 3 arguments, which must lie between MinOpCount
        /// and MaxOpCount.
        /// </summary>
        public void CreateParamList(Operator pOperator)
        {
            int n = Count;
            //Parameteranzahl muss ungerade sein
            if (n % 2 == 0)
            {
                throw new CalcException(CalcResult.cr_argument_count, pOperator.Name);
            }
            int c = (n / 2) + 1;
            if (pOperator.MaxOpCount < c || pOperator.MinOpCount > c)
                throw new CalcException(CalcResult.cr_argument_count, pOperator.Name);
            pOperator.AddOp(m_list[0]);
            for (int i = 1; i < n; i += 2)
            {
                if (!m_list[i].IsListSeparator)
                {
                    throw new CalcException(CalcResult.cr_argument_count, pOperator.Name);
                }
                pOperator.AddOp(m_list[i + 1]);
            }
        }
    }

    public class SubScript : Expression
    {
        public SubScript()
        {
            Style |= LiteralType.SUBSCRIPT;
        }
    }
}
