namespace Evdavik.Diagnostic
{
	using System;
	using System.IO;
	using System.Net;
	using System.Reflection;
	using System.Xml.Serialization;
	using Evdavik.Diagnostic.Simple;

	/// <summary>
	/// Builds error reports and sends them as XML to the report server.
	/// </summary>
	public static class Remoting
	{
		/// <summary>The application's part of the report (document, proxy, user); may be null.</summary>
		public static IMessageCallback Callback { get; set; }

		/// <summary>Address the report is posted to.</summary>
		public static string ReportUrl { get; set; }

		/// <summary>
		/// A report of the running application and system, completed by the callback.
		/// </summary>
		public static ErrorMessage CreateMessage()
		{
			var err = new ErrorMessage();
			err.app = new AppEnvironment(Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly());
			err.system = new CurrentSystem(true);
			if (Callback != null)
			{
				Callback.SetupMessage(err);
				using (var ms = Callback.GetDocumentStream())
					err.Attachment = ms?.ToArray();
				err.AttachmentFilename = Callback.GetFilename();
			}
			return err;
		}

		public static ErrorMessage CreateMessage(Exception ex)
		{
			var err = CreateMessage();
			err.exception = new ExceptionMessage(ex);
			err.message = ex.Message;
			return err;
		}

		public static byte[] ToXml(ErrorMessage err)
		{
			var ms = new MemoryStream();
			new XmlSerializer(typeof(ErrorMessage)).Serialize(ms, err);
			return ms.ToArray();
		}

		/// <summary>
		/// Posts the report (XML) to ReportUrl and returns the server's answer.
		/// </summary>
		public static string Send(ErrorMessage err)
		{
			if (string.IsNullOrEmpty(ReportUrl))
				throw new InvalidOperationException("No error report address");
			using (var wc = new WebClient())
			{
				var proxy = Callback?.GetProxy();
				if (proxy != null) wc.Proxy = proxy;
				wc.Headers[HttpRequestHeader.ContentType] = "text/xml";
				return System.Text.Encoding.UTF8.GetString(wc.UploadData(ReportUrl, ToXml(err)));
			}
		}
	}
}
