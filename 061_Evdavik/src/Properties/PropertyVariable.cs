/*
 * Adapts a PropertyValueTemplate to the algebra's variable interfaces, so formulas can read and
 * write the property on the provider reached through an IProviderReference. When built with a
 * template, it subscribes to the property's AttributeChanged and swaps the wrapped property for a
 * synonym, a replacement or null. Negative indexes walk back through IPreviousProvider links to
 * earlier providers. CreateOperator hands out formula, indexed or constant operators for scalar
 * doubles.
 */
using Evdavik.Algebra;
using System;
using System.Diagnostics;
using System.Globalization;
using Evdavik.Algebra.Attributes;
using Evdavik.Algebra.Formatter;
using Evdavik.Algebra.Variables;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    [DebuggerDisplay("PropertyVariable {VariableName} {VariableType} {VariableRank}")]
    public class PropertyVariable : IVariable, ICustomVariable
    {
        #region fields
        /// <summary>
        /// Replaced, or set to null, by attribute changes when a template was given.
        /// </summary>
        private PropertyValueTemplate m_var;
        private readonly IReadonlyTemplate m_template; //active propertytemplate is needed in order to work with aliasses
        #endregion

        #region constructors
        public PropertyVariable(PropertyValueTemplate var, IReadonlyTemplate template = null)
        {
            m_template = template;
            SetVar(var);
        }

        /// <summary>
        /// Without a template there is nowhere to look up substitutes, so the property is stored
        /// without subscribing. With a template, the old property's handler is detached before the
        /// new one is attached, so only changes on the current property are followed.
        /// </summary>
        private void SetVar(PropertyValueTemplate var)
        {
            if (m_template == null) // allow to set Var just once!
            {
                m_var = var;
            }
            else
            {
                if (m_var != null)
                    m_var.AttributeChanged -= m_var_AttributeChanged;
                m_var = var;
                if (m_var != null)
                    m_var.AttributeChanged += m_var_AttributeChanged;
            }
        }
        #endregion
        /// <summary>
        /// Reports a constant only for double requests on a property marked SteadyConstant, so
        /// IsConstant&lt;int&gt; is false even for a constant property.
        /// </summary>
        public bool IsConstant<T>(out T constantvalue)
        {
            if (AccessorAttributes.SteadyConstant(m_var) && typeof(T) == typeof(double))
            {
                constantvalue = (T)(object)AccessorAttributes.ConstantValue(m_var);
                return true;
            }
            constantvalue = default(T);
            return false;
        }

        public bool IsChangeless() => AccessorAttributes.Changeless(m_var);

        /// <summary>
        /// A synonym change swaps in the template entry named by the synonym attribute. A
        /// replacement looks up the entry with the same name again. A removal empties the variable.
        /// Any other attribute is ignored.
        /// </summary>
        void m_var_AttributeChanged(PropertyValueTemplate sender, AttrID<Prop> attribute)
        {
            if (attribute == AccessorAttributes.SynonymAttribute.id)
                SetVar(m_template.GetSafeTemplate(sender.GetAttribute(AccessorAttributes.SynonymAttribute)));
            else if (attribute == AccessorAttributes.ReplacedAttribute.id)
                SetVar(m_template.GetSafeTemplate(m_var.Name));
            else if (attribute == AccessorAttributes.RemovedAttribute.id)
                SetVar(null);
        }

        public bool IsPredefined()
        {
            return true;
        }

        /// <summary>
        /// For any culture other than the invariant one, a non-empty "label" attribute replaces the
        /// name; with the invariant culture the name is used.
        /// </summary>
        public string ToCodeName(LanguageFormatter language)
        {
            var item = m_var;
            if (item != null)
            {
                if (language.CultureInfo.LCID != CultureInfo.InvariantCulture.LCID)
                {
                    string label = item.GetAttribute<string>(AttributeRegister<Prop>.IDOf<string>("label"));
                    if (!string.IsNullOrEmpty(label))
                        return label;
                }
            }
            return VariableName;
        }

        public IAttributed Attributes => m_var;

        /// <summary>
        /// A null value gives an empty string.
        /// </summary>
        public virtual string ValueToString(object custom)
        {
            return this[custom]?.ToString() ?? string.Empty;
        }

        #region IVariable Member
        /// <summary>
        /// Only a single index is accepted: 0 reads the current value, and a negative n steps |n|
        /// providers back, so -2 follows Previous twice and reads this property's name as a double
        /// there. Positive indexes throw.
        /// </summary>
        public object this[int[] indexes, object custom]
        {
            get
            {
                if (indexes.Length != 1)
                    throw new NotSupportedException("more than one index");
                if (indexes[0] == 0)
                    return this[custom];
                if (indexes[0] < 0)
                {
                    var index = indexes[0];
                    object pp = ((IProviderReference)custom).Provider;
                    while (index < 0)
                    {
                        // A chain that ends early, such as -3 with only one earlier provider,
                        // gives 0.0 instead of failing.
                        if (pp == null)
                            return 0.0;
                        if (!(pp is IPreviousProvider previous))
                            throw new InvalidOperationException("Provider does not implement IPreviousProvider and cannot be used with negative indexes");
                        pp = previous.Previous;
                        index++;
                    }
                    if (pp != null)
                        return (pp as IPrevious).GetValue<double>(m_var.Name);
                    return 0.0;
                }
                throw new NotSupportedException("only negative index is supported");
            }
            set
            {
            }
        }

        /// <summary>
        /// Null dimensions and rank 0 make the variable a scalar; indexes only select earlier
        /// providers.
        /// </summary>
        public int[] DimensionLength => null;

        /// <summary>
        /// custom must be an IProviderReference, and the value is read from or written to its
        /// Provider.
        /// </summary>
        public virtual object this[object custom]
        {
            get { return m_var.get_Value(((IProviderReference)custom).Provider); }
            set { m_var.set_Value(((IProviderReference)custom).Provider, value); }
        }

        public PropertyValueTemplate Template => m_var;

        public string VariableName => m_var.Name;

        public int VariableRank => 0;

        public Type VariableType => m_var.DataType;
        #endregion
        #region ICustomVariable Member

        /// <summary>
        /// Operators exist only for scalar doubles. Formula properties get a plain operator for
        /// zero parameters and an indexed one for one parameter, and more parameters throw.
        /// Steady-constant properties get a fixed constant for zero parameters. Every other case
        /// returns null.
        /// </summary>
        ExOperator ICustomVariable.CreateOperator(Type requested, int ParamCount)
        {
            if (requested == typeof(double) && VariableType == typeof(double) && VariableRank == 0)
            {
                if (Template is PropertyFormulaTemplate)
                {
                    if (ParamCount == 0)
                        return new VariableFormulaOperator(this, requested);
                    if (ParamCount == 1)
                        return new IndexedVariableDoubleOperator(this, requested);
                    throw new NotSupportedException();
                }
                if (AccessorAttributes.SteadyConstant(Template) && ParamCount == 0)
                {
                    return new ConstExOperator(AccessorAttributes.ConstantValue(Template));
                }
            }
            return null;
        }

        #endregion
    }
}
