using System.IO;
using System.Net;

namespace Evdavik.Diagnostic.Simple
{
	/// <summary>
	/// Supplies what the application adds to an error report: the open document, the proxy and
	/// the user data (79 RemoteError).
	/// </summary>
	public interface IMessageCallback
	{
		MemoryStream GetDocumentStream();
		string GetFilename();
		IWebProxy GetProxy();
		void SetupMessage(ErrorMessage err);
	}
}
