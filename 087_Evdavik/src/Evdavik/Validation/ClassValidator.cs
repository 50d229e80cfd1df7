using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;


namespace Evdavik.Validation
{
	/// <summary>
	/// Validator für Objektinstanzen
	/// </summary>
	public class ClassValidator : IClassValidator
	{
		private readonly List<IValidationRule> m_rules;
		/// <summary>
		/// erzeuge eine leere Instanz
		/// </summary>
		public ClassValidator()
		{
			m_rules = new List<IValidationRule>();
		}

		/// <summary>
		/// Füge eine neue Regel hinzu
		/// </summary>
		/// <param name="rule"></param>
		public void AddRule(IValidationRule rule)
		{
			m_rules.Add(rule);
		}

		/// <summary>
		/// validiere eine Instanz
		/// </summary>
		/// <param name="source">zu validierende Instanz</param>
		/// <returns>Validierungsergebnis</returns>
		public Documents.ValidationResult Validate(object source)
		{
			// With no rules the result is OK; otherwise the first rule's result seeds the merge,
			// so rule order is the order in which results are merged.
			if (m_rules.Count == 0) return Documents.ValidationResult.OK;
			Documents.ValidationResult result = m_rules[0].Validate(source);
			for (int i = 1; i < m_rules.Count; i++)
			{
				result = result.Merge(m_rules[i].Validate(source));
			}
			return result;
		}

		/// <summary>
		/// Gibt die an und für sich verfügbgaren Fehlermeldungen zurück die sich pro Eingabefeld ableiten lassen
		/// </summary>
		/// <param name="memberitem">Eingabefeldname im Klartext</param>
		/// <returns>Liste möglicher Regeln</returns>
		public IEnumerable<IValidationRule> RulesPerMember(string memberitem)
		{
			// Matches when any of the rule's member names equals the given name, ignoring case; a
			// rule can therefore be returned for several fields.
			return m_rules.Where(x => x.DataMemberItem.Contains<string>(memberitem, StringComparer.OrdinalIgnoreCase));
		}
	}
}
