using Evdavik.Documents;

namespace Evdavik.Services
{
	/// <summary>
	/// Document services of the central service provider.
	/// </summary>
	public static class _DocumentsExtension
	{
		public static IDocumentInformation CurrentDocumentInformation(this ICentralServiceProvider services) => services.Get(Only.CurrentDocumentInformation);
	}
}
