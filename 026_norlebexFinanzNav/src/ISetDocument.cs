namespace norlebex.FinanzNav {
	using Evdavik.Documents;

	/// <summary>
	/// ISetDocument
	/// </summary>
	public interface ISetDocument {

		/// <summary>
		/// SetDocument
		/// </summary>
		/// <param name="doc"></param>
		void SetDocument(IDocument doc);
	}
}
