using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik.Formatting;

namespace Evdavik.Validation
{
	/// <summary>
	/// Formattiertes Binding
	/// </summary>
	/// <typeparam name="TypeToValidate"></typeparam>
	public class FormattedBinding<TypeToValidate> : Binding
	{
		/// <summary>
		/// Never assigned in the shown code, so parse and format fall through to the base binding.
		/// </summary>
		private IConvertibleType<TypeToValidate> m_converter;

		/// <summary>
		/// Every constructor passes true for formattingEnabled, so Parse and Format events and the
		/// format string take effect.
		/// </summary>
		public FormattedBinding(string propertyName, object dataSource, string dataMember, DataSourceUpdateMode updateMode, object nullValue)
			: base(propertyName, dataSource, dataMember, (true), updateMode, nullValue)
		{
		}

		public FormattedBinding(string propertyName, object dataSource, string dataMember, DataSourceUpdateMode updateMode, object nullValue, string formatString)
			: base(propertyName, dataSource, dataMember, (true), updateMode, nullValue, formatString)
		{
		}

		public FormattedBinding(string propertyName, object dataSource, string dataMember, DataSourceUpdateMode updateMode, object nullValue, string formatString, IFormatProvider formatInfo)
			: base(propertyName, dataSource, dataMember, (true), updateMode, nullValue, formatString, formatInfo)
		{

		}

		public FormattedBinding(string propertyName, object dataSource, string dataMember) : base(propertyName, dataSource, dataMember, (true))
		{
		}
		/// <summary>
		/// Parse and format only delegate to the base binding, so this type behaves like a plain
		/// Binding with formatting switched on.
		/// </summary>
		protected override void OnParse(System.Windows.Forms.ConvertEventArgs cevent)
		{
			base.OnParse(cevent);
		}
		protected override void OnFormat(System.Windows.Forms.ConvertEventArgs cevent)
		{
			base.OnFormat(cevent);
		}
	}

	/// <summary>
	/// Validierung für eine Einzelne Eigenschaft
	/// </summary>
	public class SingleValueRule : IValidationRule
	{
		/// <summary>
		/// One validator applied to one named property of the validated object.
		/// </summary>
		private readonly IValueValidator valueValidator;
		private readonly string m_datamember;
		/// <summary>
		/// Erzeuge eine neue Validierungsregel
		/// </summary>
		/// <param name="datamember">Eigenschaftsname</param>
		/// <param name="validator"></param>
		public SingleValueRule(string datamember, IValueValidator validator)
		{
			valueValidator = validator;
			m_datamember = datamember;
		}

		/// <summary>
		/// Die von dieser Regel zu validierende Eigenschaft
		/// </summary>
		public IValueValidator Validator => valueValidator;

		/// <summary>
		/// Die Dateninputs an denen man die Validierung anhängen kann
		/// </summary>
		public IEnumerable<string> DataMemberItem {
			get
			{
				// A single member name; ClassValidator.RulesPerMember matches against this
				// sequence.
				yield return m_datamember;
			}
		}

		/// <summary>
		/// Führe die Validierung aus
		/// </summary>
		/// <param name="source"></param>
		/// <returns></returns>
		public Documents.ValidationResult Validate(object source)
		{
			// Looks up a public instance property by exact name; if none exists, pi is null and
			// the next line throws NullReferenceException.
			System.Reflection.PropertyInfo pi = source.GetType().GetProperty(m_datamember);
			var result= valueValidator.Validate(pi.GetValue(source, null));
			// Tags the failure with the property name so results can be mapped back to input
			// fields.
			result.MemberItem = m_datamember;
			return new Documents.ValidationResult(result);
		}
	}
}
