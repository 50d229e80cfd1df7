using System;
namespace Evdavik
{
	/// <summary>
	/// Error handler writes a message to the user interface
	/// </summary>
	public class UserMessageOnlyErrorHandler :ErrorHandler 
	{
		/// <summary>
		/// Shows the error to the user and writes no log.
		/// </summary>
		protected override void ReportErrorOverride(Exception ex)
		{
			this.UserMessage(ex);
		}
	}
}
