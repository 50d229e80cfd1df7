using System.Collections.Generic;
using Evdavik.Documents;
using System.Windows.Forms;


namespace Evdavik.Validation
{
	/// <summary>
	/// Interface für eine Validierung
	/// </summary>
	public interface IClassValidator
	{
		/// <summary>
		/// Validiere eine Instanz
		/// </summary>
		/// <param name="source">zu validierende Instanz</param>
		/// <returns>Validierungsergebnis</returns>
		ValidationResult Validate(object source);

		/// <summary>
		/// Gibt die an und für sich verfügbgaren Fehlermeldungen zurück die sich pro Eingabefeld ableiten lassen
		/// </summary>
		/// <param name="memberitem">Eingabefeldname im Klartext</param>
		/// <returns>Liste möglicher Regeln</returns>
		IEnumerable<IValidationRule> RulesPerMember(string memberitem);
	}

	/// <summary>
	/// interface for an error viewer
	/// </summary>
	public interface IErrorProvider
    {
		/// <summary>
		/// clear error provider
		/// </summary>
		void Clear();

		/// <summary>
		/// clear error provider in bound to an control
		/// </summary>
		/// <param name="control">the control</param>
		void Clear(Control control);

		/// <summary>
		/// Display an error message to an control
		/// </summary>
		/// <param name="target">target control</param>
		/// <param name="message">message</param>
		void ShowAtControl(Control target, string message);

		/// <summary>
		/// Display an error message to an control
		/// </summary>
		/// <param name="target">target control</param>
		/// <param name="message">message</param>
		void ShowAtControl(Control target, ValidationFail message);
    }
}
