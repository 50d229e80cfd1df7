using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Compiler;
using Evdavik.Properties;

namespace Evdavik.Algebra.Variables
{
    /// <summary>
    /// Property computed by a formula over the other properties of the template, e.g. "A + B[-1]".
    /// The formula is parsed by Compile; reading the value runs it for the provider.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("PropertyFormulaTemplate {Name} = {formula}")]
    public abstract class PropertyFormulaTemplate : PropertyValueTemplate
    {
        public readonly string formula;

        protected PropertyFormulaTemplate(string name, string formula) : base(name, null)
        {
            this.formula = formula ?? string.Empty;
        }

        /// <summary>The parsed formula, ending with its result operator; null before Compile.</summary>
        public Executable Executable { get; protected set; }

        /// <summary>
        /// Parses the formula with the parser of <paramref name="c"/> (created by the registered IParserCreator
        /// when missing); errors are added to c.errors.
        /// </summary>
        public override void Compile(CompileParam c)
        {
            if (c.ep == null)
                Central.Instance.Get(ParserCreator.DefaultInstance).CreateParser(c);
            var exe = new Executable();
            var ops = c.ep.Run(formula, c, out var error, DataType);
            if (!string.IsNullOrEmpty(error))
            {
                exe.AddError(0, 0, error);
                c.errors.Add(Name + ": " + error);
            }
            else
            {
                exe.AddOperations(ops, 1, Name);
                if (c.CompileToLambda)
                {
                    // The lambda is made from the operators without the result operator.
                    var body = new Executable();
                    body.AddOperations(ops, 1, Name);
                    body.CreateLambda();
                    exe.TypedLambda = body.TypedLambda;
                    exe.ObjectLambda = body.ObjectLambda;
                }
                exe.AddOperation(new ResultExOperator(DataType), 1, Name);
            }
            Executable = exe;
        }

        public override object get_Value(PropertyProvider provider)
        {
            var exe = Executable ?? throw new InvalidOperationException($"formula {Name} is not compiled");
            if (exe.HasErrors())
                throw new InvalidOperationException($"formula {Name}: " + string.Join(", ", exe.GetErrorsSimple()));
            if (exe.ObjectLambda != null)
                return exe.ObjectLambda(provider);
            var os = new OpStack { custom = provider };
            exe.RunFastSkipLast(os);
            return TypeConversion(os.Pop());
        }

        protected abstract object TypeConversion(object value);

        /// <summary>
        /// A formula that only names another position is its synonym (the compiled accessors read and
        /// write it there, see AccessorCode): the value is written to that position. Any other formula
        /// cannot be written.
        /// </summary>
        public override void set_Value(PropertyProvider provider, object value)
        {
            var synonym = provider.Template?.GetTemplate(formula.Trim());
            if (synonym != null && synonym != this) { synonym.set_Value(provider, value); return; }
            throw new InvalidOperationException("Cannot write value of " + m_name);
        }

        /// <summary>A synonym is multiplied at the position it names (Plan-GuV "Umsatz festlegen" keeps the quotes of materialaufwand etc.).</summary>
        public override MultiplyParticels PrepareMultiply(IReadonlyTemplate t)
        {
            var synonym = t.GetTemplate(formula.Trim());
            return synonym != null && synonym != this ? synonym.PrepareMultiply(t) : null;
        }

        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            // Computed from the other properties, nothing to copy.
        }

        public override bool Writeable => false;

        public override Dependency[] DependsFrom()
        {
            if (Executable == null || Executable.HasErrors()) return null;
            return Executable.Dependencies().ToArray();
        }

        /// <summary>A formula is as constant as its inputs; a constant formula is found by the optimiser.</summary>
        public override ConstResult IsConst() => ConstResult.Depends;

        public override CompiledMemberType CompiledMemberType() => Compiler.CompiledMemberType.method;

        /// <summary>Writes the formula as a method of the generated class.</summary>
        public override void GenerateCode(string section, CodingParameter cp)
        {
            if (section != "Member" || Executable == null) return;
            bool locking = cp.TryLocking && DataType.IsPrimitive && cp.GroupLock != null && cp.GroupLock.CreateLockVariable(cp, Name, CodeTypeName);
            string code = Executable.ToCSharpString(cp.cga);
            cp.BeginBlock(97, CodeModifier + " " + CodeTypeName + " " + Name + "()");
            if (locking)
                cp.GroupLock.CreateLockGet(cp, Name, code, CodeTypeName, new List<string>());
            else
                cp.writer.WriteLine("return ({0})({1});", CodeTypeName, code);
            cp.EndBlock(97);
        }
    }

    /// <summary>Formula property with result type T.</summary>
    public class PropertyFormulaTemplate<T> : PropertyFormulaTemplate
    {
        public PropertyFormulaTemplate(string name, string formula) : base(name, formula) { }

        public override Type DataType => typeof(T);

        protected override object TypeConversion(object value)
        {
            if (value is T) return value;
            return Convert.ChangeType(value, typeof(T), System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
