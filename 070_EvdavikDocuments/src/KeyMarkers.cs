namespace Evdavik.Documents
{
	/// <summary>
	/// ID domain of document member names (IDType&lt;DocMbr&gt;, Key&lt;DocMbr,T&gt;).
	/// </summary>
	public class DocMbr { }

	/// <summary>
	/// ID domain of extension service keys (ExtensionKey&lt;T&gt;).
	/// </summary>
	public class _Extension_ { }
}
