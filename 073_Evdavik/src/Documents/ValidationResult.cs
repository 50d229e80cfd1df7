using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Documents
{
	/// <summary>
	/// Outcome of validating one value; MemberItem names the input field it belongs to.
	/// </summary>
	public class ValidationFail
	{
		public ValidationState State { get; set; }
		public string MemberItem { get; set; }
	}

	/// <summary>
	/// The failures of validating an instance; OK holds none, Merge collects those of both.
	/// </summary>
	public class ValidationResult
	{
		public static readonly ValidationResult OK = new ValidationResult(Enumerable.Empty<ValidationFail>());

		readonly ValidationFail[] m_fails;

		ValidationResult(IEnumerable<ValidationFail> fails)
		{
			m_fails = fails.Where(f => f != null && f.State != ValidationState.OK).ToArray();
		}

		public ValidationResult(ValidationFail fail) : this(new[] { fail }) { }

		public IEnumerable<ValidationFail> Fails => m_fails;

		/// <summary>
		/// The highest state of the failures, OK when there are none.
		/// </summary>
		public ValidationState State => m_fails.Length == 0 ? ValidationState.OK : m_fails.Max(f => f.State);

		public ValidationResult Merge(ValidationResult other)
		{
			return new ValidationResult(m_fails.Concat(other.m_fails));
		}
	}
}
