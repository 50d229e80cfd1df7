/*
 * Maps the console calls onto WinForms. Log writes to the trace under the category name. Prompt
 * and Question show a modal message box titled with the product name, with buttons chosen from the
 * offered answers and an icon chosen from the category. Question then turns the pressed button
 * back into a ConsoleResult.
 */
using System.Diagnostics;
using System.Windows.Forms;

namespace Evdavik
{
	/// <summary>
	/// Console of the WinForms application: prompts and questions are message boxes, log lines go
	/// to the trace; Status does nothing here (WindowsStatusConsole shows it).
	/// </summary>
	public class WindowsConsole : IConsole
	{
		public virtual void Log(string message, ConsoleCategory category)
		{
			Trace.WriteLine(message, category.ToString());
		}

		public virtual void Prompt(string message, ConsoleCategory category)
		{
			MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, Icon(category));
		}

		public virtual ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category)
		{
			var answer = MessageBox.Show(message, Application.ProductName, Buttons(possibleResults), Icon(category));
			switch (answer)
			{
				case DialogResult.Yes: return ConsoleResult.Yes;
				case DialogResult.No: return ConsoleResult.No;
				case DialogResult.OK: return ConsoleResult.Ok;
				case DialogResult.Retry: return ConsoleResult.Retry;
				case DialogResult.Abort: return ConsoleResult.Abort;
				// Ignore from the AbortRetryIgnore box, and any other result, falls back to
				// Cancel, even when Cancel was not offered.
				default: return ConsoleResult.Cancel;
			}
		}

		public virtual void Status(StatusMessage message)
		{
		}

		/// <summary>
		/// The offered answers pick the buttons; Cancel alone or nothing known gives OK/Cancel.
		/// </summary>
		static MessageBoxButtons Buttons(ConsoleResult possible)
		{
			bool cancel = (possible & ConsoleResult.Cancel) != 0;
			// The order of checks sets priority: when Yes or No is offered, Abort, Retry and Ok
			// are ignored. For example, Yes|No|Cancel gives YesNoCancel and Retry|Cancel gives
			// RetryCancel.
			if ((possible & (ConsoleResult.Yes | ConsoleResult.No)) != 0)
				return cancel ? MessageBoxButtons.YesNoCancel : MessageBoxButtons.YesNo;
			if ((possible & ConsoleResult.Abort) != 0)
				return MessageBoxButtons.AbortRetryIgnore;
			if ((possible & ConsoleResult.Retry) != 0)
				return MessageBoxButtons.RetryCancel;
			// Ok alone gives OK; Ok with Cancel, Cancel alone or nothing gives OKCancel.
			return (possible & ConsoleResult.Ok) != 0 && !cancel ? MessageBoxButtons.OK : MessageBoxButtons.OKCancel;
		}

		static MessageBoxIcon Icon(ConsoleCategory category)
		{
			switch (category)
			{
				case ConsoleCategory.Error:
				case ConsoleCategory.Critical:
				// Both Internet categories show the error icon too.
				case ConsoleCategory.Internet:
				case ConsoleCategory.Internet_WR:
					return MessageBoxIcon.Error;
				case ConsoleCategory.Warning:
					return MessageBoxIcon.Warning;
				case ConsoleCategory.Question:
					return MessageBoxIcon.Question;
				default:
					return MessageBoxIcon.Information;
			}
		}
	}
}
