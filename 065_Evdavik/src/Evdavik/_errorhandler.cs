using System;
using System.IO;
using System.Text;
using Evdavik.Services;
namespace Evdavik
{
	/// <summary>
	/// Base class to report errors
	/// </summary>
	public abstract class ErrorHandler : IErrorHandler
	{
		/// <summary>
		/// Set only while ReportError runs, so subclasses can tell a report is in progress.
		/// </summary>
		protected bool m_reporting = false;
		/// <summary>
		/// formatet error to a string and send it to the
		/// user interface
		/// </summary>
		protected void UserMessage(Exception ex)
		{
			// Does nothing when no console service is registered.
			Central.Instance.Console()?.Prompt(ErrorHandler.FormatError(ex), ConsoleCategory.Error);
		}

		/// <summary>
		/// formats an exception to a string for user interface
		/// </summary>
		/// <param name="ex">exception</param>
		/// <returns>formatted string</returns>
		public static string FormatError(Exception ex)
		{
			// Walks the InnerException chain outermost first, one block per exception, each
			// followed by a blank line.
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			Exception current = ex;
			System.Collections.Generic.List<Exception> exceptions = new System.Collections.Generic.List<Exception>();
			while (current != null)
			{
				exceptions.Add(current);
				current = current.InnerException;
			}
			foreach (Exception e in exceptions)
			{
				sb.Append(e.Message+"\n");
				// Stack traces are added only when the global Stacktrace switch is on.
				if ((Stacktrace) && (!String.IsNullOrEmpty(e.StackTrace)))
					sb.Append(e.StackTrace + "\n");
				sb.Append("\n");
			}
			sb.Append("\n");
			return sb.ToString();
		}
		protected abstract void ReportErrorOverride(Exception ex);
		/// <summary>
		/// Report an error
		/// </summary>
		/// <param name="ex">exception</param>
		public void ReportError(Exception ex)
		{
			// An error while one is reported (the online report writes the document) is only shown: reported, it would be
			// reported again without end.
			if (m_reporting) { UserMessage(ex); return; }
			// The finally block clears the flag even when reporting throws or returns early.
			m_reporting = true;
			try
			{
				// A LocalUserUIException only wraps the real error: its inner exception is shown
				// to the user and nothing else is reported or logged.
				if (ex is Basics.LocalUserUIException)
				{
					UserMessage(ex.InnerException);
					return;
				}
				ReportErrorOverride(ex);
			}
			catch (Exception)
			{
				// Any failure inside the handler falls back to a plain console prompt with the
				// original message, so reporting never throws.
				Central.Instance.Console()?.Prompt(
					"Error in ErrorReport\r\n" + ex.Message, ConsoleCategory.Error);
			}
			finally
			{
				m_reporting = false;
			}
		}
		/// <summary>
		/// Static, so the switch applies to every error handler at once.
		/// </summary>
		static bool m_stacktrace;
		/// <summary>
		/// Additional stacktrace should be printed or not
		/// </summary>
		[Evdavik.Infrastructure.Attributes.ExternalSwitch("Stacktrace in Fehlermeldungen", Category="Application")]
		public static bool Stacktrace
		{
			get { return m_stacktrace; }
			set { m_stacktrace = value; }
		}
	}
	/// <summary>
	/// Prefixes the message and ToString with the file name when one is given; an empty name leaves
	/// both as the inner exception's.
	/// </summary>
	public class FileRelatedException : Exception
	{
		readonly string filename;
		readonly Exception inner;
		/// <summary>
		/// The message is built in a static helper because it must exist before the base
		/// constructor runs.
		/// </summary>
		public FileRelatedException(Exception inner,string filename) : base(_Message(filename,inner))
		{
			this.inner = inner;
			this.filename = filename;
		}
		public override string ToString()
		{
			if (string.IsNullOrEmpty(filename))
				return inner.ToString();
			return string.Format("Current File: {0}\r\n{1}", filename, inner);
		}
		private static string _Message(string filename, Exception ex)
		{
			if (string.IsNullOrEmpty(filename))
				return ex.Message;
			return "Current File: " + filename + "\r\n" + ex.Message;
		}
	}
}
