using System;
using System.Globalization;

namespace Evdavik
{
	/// <summary>
	/// Marker type of the settings name table (SettingsKey).
	/// </summary>
	public class StID { }

	/// <summary>
	/// Kind of a console message; the lower-case and upper-case names are the same kinds under the
	/// names callers use.
	/// </summary>
	public enum ConsoleCategory
	{
		Information, Warning, Error, Question, Critical, Debug, Status, Internet, Internet_WR,
		Info = Information, info = Information, Notification = Information, Normal = Information, General = Information,
		ASTERISK = Information, LocSpecial = Information, eCCOutputPopup = Information,
		Write = Status, Stamp = Status, eCCOutput = Status,
		Issue = Warning, Alert = Warning,
		Failed = Error, Exc = Error,
		QUESTION = Question, Powerblocks = Question, delete = Question,
		Ignore = Debug,
	}

	/// <summary>
	/// Answers of a console question; combined, the choices offered.
	/// </summary>
	[Flags]
	public enum ConsoleResult
	{
		None = 0, Yes = 1, No = 2, Ok = 4, Cancel = 8, Retry = 16, Abort = 32,
		YesNo = Yes | No, YesNoCancel = Yes | No | Cancel, OkCancel = Ok | Cancel,
		YES = Yes, yes = Yes, NO = No, no = No, OK = Ok, ok = Ok,
		YES_NO = YesNo, ok_cancel = OkCancel, Retrying = Retry,
	}

	/// <summary>
	/// Talks to the user: log lines, message prompts, questions and status.
	/// </summary>
	public interface IConsole
	{
		void Log(string message, ConsoleCategory category);
		void Prompt(string message, ConsoleCategory category = ConsoleCategory.Information);
		ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category = ConsoleCategory.Question);
		void Status(StatusMessage message);
	}

	public interface IErrorHandler
	{
		void ReportError(Exception ex);
	}

	/// <summary>
	/// Translates a text key into the current language.
	/// </summary>
	public interface ILocalizeString
	{
		string this[string key] { get; }
	}

	public interface IReadOnlyCatalog
	{
		T Get<T>(string name) where T : class;
		T Get<T>(Key<Cat, T> key) where T : class;
		bool ContainsElement(string key);
	}

	/// <summary>
	/// Application settings stored per name.
	/// </summary>
	public interface ISettings
	{
		T Get<T>(string name);
		T Get<T>(SettingsKey<T> key);
		void Set<T>(string name, T value);
		void Set<T>(SettingsKey<T> key, T value);
		bool HasValue(string name);
	}

	public interface IResourceCulture
	{
		CultureInfo Culture { get; set; }
	}

	/// <summary>
	/// Implemented by controls that redo their texts when the culture changes.
	/// </summary>
	public interface ICultureChanged
	{
		void OnCultureChanged();
	}

	/// <summary>
	/// Accepts services into a registry.
	/// </summary>
	public interface ICentralServiceAcceptor
	{
		void Set<T>(Key<Central, T> key, T value) where T : class;
		void SetInformation(Intern.ServiceInformation value);
	}
}
