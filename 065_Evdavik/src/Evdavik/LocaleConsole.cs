/*
 * Translates each message through the central translator and then forwards it to the central
 * console. Null or empty messages pass through without a lookup.
 */
using System;
using Evdavik.Services;
namespace Evdavik
{
	public class LocaleConsole : IConsole
	{
		private string Translate(string message)
		{
			if (string.IsNullOrEmpty(message))
				return message;
			return Central.Instance.Translator()[message];
		}
		#region IConsole Members

        public void Log(string message, ConsoleCategory category)
		{
			Central.Instance.Console().Log(Translate(message), category);
		}

        public void Prompt(string message, ConsoleCategory category)
		{
			Central.Instance.Console().Prompt(Translate(message), category);
		}

		public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category)
		{
			return Central.Instance.Console().Question(Translate(message), possibleResults, category);
		}

		public void Status(StatusMessage message)
		{
			// The status message is changed in place, so the caller's object holds the translated
			// text afterwards.
			message.Text = Translate(message.Text);
			Central.Instance.Console().Status(message);            
        }

		#endregion
    }
}
