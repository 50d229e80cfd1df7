/*
 * Calls methods with up to four parameters through strongly typed Func delegates instead of
 * reflective Invoke. Create builds the list of parameter types plus the return type, picks the
 * FFOp generic with that many type arguments and constructs it by reflection. It then gives it a
 * delegate from CreateDelegate. Longer signatures fall back to FuncExOperator. Each FFOp pops its
 * operands with the last argument on top and pushes the result.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;

namespace Evdavik.Algebra
{
    public abstract class FastFuncExOperator : FuncExOperator
    {
        protected abstract void SetFunc(Delegate d);

        public FastFuncExOperator(Arity f)
            : base(f)
        {
        }

        public override StackUse StackUse()
        {
            return new StackUse(ParamCount, 1);
        }

        public static FuncExOperator Create(Arity a)
        {
            // The return type goes last. For example, double Max(double, double) gives [double,
            // double, double], length 3, which selects FFOp<,,>.
            Type[] signature = a.mi.GetParameters()
                .Select(x => x.ParameterType)
                .Concat(new Type[] { a.mi.ReturnType })
                .ToArray();

            Type generic;
            switch (signature.Length)
            {
                case 0:
                    throw new InvalidOperationException();
                case 1:
                    generic = typeof(FFOp<>);
                    break;
                case 2:
                    generic = typeof(FFOp<,>);
                    break;
                case 3:
                    generic = typeof(FFOp<,,>);
                    break;
                case 4:
                    generic = typeof(FFOp<,,,>);
                    break;
                case 5:
                    generic = typeof(FFOp<,,,,>);
                    break;
                // Five or more parameters make the signature six or more types long, so the
                // reflective operator is used.
                default:
                    return new FuncExOperator(a);
            }
            // The type arguments follow the signature order, parameters first and then the result,
            // matching Func's own order.
            Type constructed = generic.MakeGenericType(signature);
            var result = (FastFuncExOperator)constructed.GetConstructor(new Type[] { typeof(Arity) })
                .Invoke(new object[] { a });
            // SetFunc must run before Execute, since m_func starts out null.
            result.SetFunc(CreateDelegate(a.mi));
            return result;
        }

        public static Delegate CreateDelegate(MethodInfo method)
        {
            Type[] signature = method.GetParameters()
                .Select(p => p.ParameterType)
                .Concat(new Type[] { method.ReturnType })
                .ToArray();
            // GetDelegateType picks the Func type with this exact signature, which is the cast
            // that SetFunc applies.
            return Delegate.CreateDelegate(Expression.GetDelegateType(signature), null, method);
        }
    }

    /// <summary>
    /// With one type argument the method takes no parameters, and T1 is its return type.
    /// </summary>
    public class FFOp<T1> : FastFuncExOperator
    {
        Func<T1> m_func;

        public FFOp(Arity f)
            : base(f)
        {
        }

        public override void Execute(OpStack operands)
        {
            operands.Push(m_func());
        }

        protected override void SetFunc(Delegate d)
        {
            m_func = (Func<T1>)d;
        }

        /// <summary>
        /// The fixed count matches the generic arity and feeds StackUse.
        /// </summary>
        public override int ParamCount { get { return 0; } }
    }

    public class FFOp<T1, T2> : FastFuncExOperator
    {
        Func<T1, T2> m_func;

        public FFOp(Arity f)
            : base(f)
        {
        }

        public override void Execute(OpStack operands)
        {
            operands.Push(m_func((T1)operands.Pop()));
        }

        protected override void SetFunc(Delegate d)
        {
            m_func = (Func<T1, T2>)d;
        }

        public override int ParamCount { get { return 1; } }
    }

    public class FFOp<T1, T2, T3> : FastFuncExOperator
    {
        Func<T1, T2, T3> m_func;

        public FFOp(Arity f)
            : base(f)
        {
        }

        public override void Execute(OpStack operands)
        {
            // The second argument is on top and is popped first. For f(a, b) with stack [a, b], b
            // is popped, then a.
            T2 second = (T2)operands.Pop();
            operands.Push(m_func((T1)operands.Pop(), second));
        }

        protected override void SetFunc(Delegate d)
        {
            m_func = (Func<T1, T2, T3>)d;
        }

        public override int ParamCount { get { return 2; } }
    }

    public class FFOp<T1, T2, T3, T4> : FastFuncExOperator
    {
        public Func<T1, T2, T3, T4> m_func;

        public FFOp(Arity f)
            : base(f)
        {
        }

        public override void Execute(OpStack operands)
        {
            object[] args = operands.GetArguments3();
            operands.Push(m_func((T1)args[0], (T2)args[1], (T3)args[2]));
        }

        protected override void SetFunc(Delegate d)
        {
            m_func = (Func<T1, T2, T3, T4>)d;
        }

        public override int ParamCount { get { return 3; } }
    }

    public class FFOp<T1, T2, T3, T4, T5> : FastFuncExOperator
    {
        public Func<T1, T2, T3, T4, T5> m_func;

        public FFOp(Arity f)
            : base(f)
        {
        }

        public override void Execute(OpStack operands)
        {
            object[] args = operands.GetArguments4();
            operands.Push(m_func((T1)args[0], (T2)args[1], (T3)args[2], (T4)args[3]));
        }

        protected override void SetFunc(Delegate d)
        {
            m_func = (Func<T1, T2, T3, T4, T5>)d;
        }

        public override int ParamCount { get { return 4; } }
    }
}
