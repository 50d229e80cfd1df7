/*
 * Display formatter that writes each variable as its current value from a PropertyProvider instead
 * of by its name.
 */
using System;
using Evdavik.Properties;
using Evdavik.Compiler;
namespace Evdavik.Algebra.Formatter {
	/// <summary>
	/// Formats variables as their current values from the property provider.
	/// </summary>
	public class VariableAsValueFormatter : DisplayFormatter {
		public static IDType<Language> ID=(IDType<Language>)"VaV";
		
		public override string Language {
			get {
				return ID.Name;
			}
		}

		#region constructors
		public VariableAsValueFormatter(PropertyProvider provider) {
			m_provider=provider;
		}
		#endregion

		#region private members
		private readonly PropertyProvider m_provider;
		#endregion

		public override string FormatVariable(IVariable variable, ICodeCalling calling) {
			// Falls back to the name form when there is no provider, no template, or no template
			// entry for the variable.
			if(m_provider!=null && m_provider.Template!=null) {
				PropertyValueTemplate pt=m_provider.Template.GetTemplate(variable.VariableName);
				if(pt!=null)
					return m_provider[pt.GetAccessor().Name].ToString();
			}
			return base.FormatVariable(variable,calling);
		}

		public override string FormatIndexedVariable(IVariable var, Evdavik.Compiler.CodeGeneratorArguments cga) {
			// Indexed variables cannot be written as values and are always rejected.
			throw new System.NotSupportedException();
		}
	}
}
