namespace Evdavik.Collections
{
	public interface IReadonlyIndex<TKey, TElement>
	{
		TElement this[TKey key] { get; }
	}

	public interface IIndex<TKey, TElement>
	{
		TElement this[TKey key] { get; set; }
		/// <summary>
		/// Returned for a key that has no element.
		/// </summary>
		TElement DefaultNotFoundElement { get; set; }
	}
}
