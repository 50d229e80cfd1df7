using System;
using System.Collections.Generic;
using Evdavik.Documents;

namespace Evdavik.Validation
{
	/// <summary>
	/// Interface für eine einzelne Validierung
	/// </summary>
	public interface IValidationRule
	{
		/// <summary>
		/// Die Datenitem an dem die die Validierung hängt
		/// </summary>
		IEnumerable<string> DataMemberItem { get; }
	
		/// <summary>
		/// Validiere eine Instanz
		/// </summary>
		/// <param name="source">zu validierende Instanz</param>
		/// <returns>Validierungsergebnis</returns>
		ValidationResult Validate(object source);
	}

	/// <summary>
	/// Validierung eines Wertes
	/// </summary>
	public interface IValueValidator
	{
		/// <summary>
		/// Führe die Validierung aus
		/// </summary>
		/// <param name="source">Wert</param>
		/// <returns>Validierungsstatus</returns>
		ValidationFail Validate(object source);
	}
	/// <summary>
	/// Validierung eines Wertes
	/// </summary>
	/// <typeparam name="T">Type des Weres</typeparam>
	public interface IValueValidator<T>
	{
		/// <summary>
		/// Führe die Validierung aus
		/// </summary>
		/// <param name="source">Wert</param>
		/// <returns>Validierungsstatus</returns>
		ValidationFail Validate(T source);
	}
}
