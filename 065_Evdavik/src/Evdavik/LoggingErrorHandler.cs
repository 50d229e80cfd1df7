/*
 * Reports each error to the user first and then appends it to a log file, with the current date,
 * time and full exception text.
 */
using System;
using System.IO;
namespace Evdavik
{
	public class LoggingErrorHandler : ErrorHandler
	{
		private readonly string logfile;
		public LoggingErrorHandler(string logfile)
		{
			// An empty path is refused, and the message points to the plain ErrorHandler class
			// instead.
			if (string.IsNullOrEmpty(logfile))
			{
				throw new InvalidOperationException("use ErrorHandler class");
			}
			this.logfile = logfile;
		}
		protected void LogError(Exception ex)
		{
			// Append mode adds to an existing log rather than overwriting it, and the finally
			// block closes the file even if a write throws.
			StreamWriter l = new System.IO.StreamWriter(logfile, true);
			if (l != null)
			{
				try
				{
					DateTime date = DateTime.Now;
					l.WriteLine(string.Format("-- Exception -- {0} - {1}", date.ToShortDateString(), date.ToShortTimeString()));
					l.WriteLine(ex.ToString());
				}
				finally
				{
					l.Close();
				}
			}
		}

		protected override void ReportErrorOverride(Exception ex)
		{
			UserMessage(ex);
			LogError(ex);
		}
	}
}
