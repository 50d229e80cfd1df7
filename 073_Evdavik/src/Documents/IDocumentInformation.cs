namespace Evdavik.Documents
{
	public delegate void DocumentChangedHandler(IDocumentInformation sender);
	public delegate void DocumentInfoChangedHandler(IDocumentInformation sender);

	/// <summary>
	/// The open document with its file, file type and flags (BasicApp.CurrentDocument).
	/// </summary>
	public interface IDocumentInformation
	{
		event DocumentChangedHandler DocumentChanged;
		event DocumentInfoChangedHandler DocumentInfoChanged;
		IDocument Document { get; }
		System.IO.FileInfo FileInfo { get; }
		IFileType FileType { get; }
		bool IsUnsaved { get; }
		bool IsReadonly { get; }
	}

	/// <summary>
	/// Central keys of the document services.
	/// </summary>
	public static class Only
	{
		public static readonly CentralKey<IDocumentInformation> CurrentDocumentInformation = "CurrentDocumentInformation";
	}
}
