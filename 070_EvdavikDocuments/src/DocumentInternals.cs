namespace Evdavik.Documents
{
    /// <summary>
    /// provides a mechanism that is like an aspect object. 
    /// </summary>
    public interface IComputedMember<T>
    {
        /// <summary>
        /// The document must be set before Compute is called.
        /// </summary>
        void SetDocument(IDocument doc);
        T Compute();
    }

	/// <summary>
	/// A long task that runs against a document, reports progress through ProgressEvent and records
	/// any failure through SetError.
	/// </summary>
	public interface ILengthyOperation
	{
		event ProgressEventHandler ProgressEvent;
		void OnProgress(float progress);
		void Init(IDocument doc);
		void run();
		bool successfull { get; }
		void SetError(System.Exception ex);
	}

	public delegate void ProgressEventHandler(float progress);
}
