/*
 * Declares the keys under which well-known services are stored in Central, plus a status message
 * carrying a sender, a text and a progress value.
 */
namespace Evdavik
{
	public static class Sole
	{
		public static readonly CentralKey<IErrorHandler> ErrorHandler = "ErrorHandler";
		public static readonly CentralKey<IConsole> Console = "Console";
		public static readonly CentralKey<IConsole> LocaleConsole = "LocaleConsole";
		public static readonly CentralKey<IReadOnlyCatalog> Catalog = "Catalog";
		public static readonly CentralKey<ILocalizeString> Translator = "Translator";
		/// <summary>
		/// Central resolves by the string, so this key is named "ApplicationSettings", not
		/// "Settings".
		/// </summary>
		public static readonly CentralKey<ISettings> Settings = "ApplicationSettings";
		public static readonly CentralKey<IResourceCulture> Resources = "Resources";

	}
	public class StatusMessage
	{
		public object Sender { get; }
		public string Text { get; set; }
		public int Progress { get; }
		/// <summary>
		/// progress defaults to -1 when omitted.
		/// </summary>
		public StatusMessage(object sender, string text, int progress = -1)
		{
			Sender = sender;
			Text = text;
			Progress = progress;
		}
	}
}
