namespace Evdavik.Validation.BluePrint
{
	/// <summary>
	/// a container of properties
	/// </summary>
	public interface IPropertySource
	{
		/// <summary>
		/// get an property
		/// </summary>
		/// <typeparam name="T">type of property</typeparam>
		/// <param name="key">name of property</param>
		/// <returns>value</returns>
		T Get<T>(PropertyID<T> key);

		/// <summary>
		/// try to reterive an property
		/// </summary>
		/// <typeparam name="T">type of property</typeparam>
		/// <param name="key">name of font</param>
		/// <param name="value">value</param>
		/// <returns>true: set property</returns>
		bool TryGet<T>(PropertyID<T> key, out T value);
		/// <summary>
		/// get an propetty or defaultValue
		/// </summary>
		/// <typeparam name="T">type of property</typeparam>
		/// <param name="key">name of property</param>
		/// <param name="defaultValue">value to retrive when property can't found</param>
		/// <returns>value of property</returns>
		T Get<T>(PropertyID<T> key, T defaultValue);
	}

	/// <summary>
	/// stacked hierarchy of propertystores
	/// </summary>
	public class PropertyHierarchie : IPropertySource
	{
		/// <summary>
		/// Index 0 is searched first, so earlier stores shadow later ones.
		/// </summary>
		PropertyStore[] m_stack;
		/// <summary>
		/// create a new instance
		/// </summary>
		/// <param name="stack">stack hierachie</param>
		public PropertyHierarchie(params PropertyStore[] stack)
		{
			// The array is kept as passed, so later changes to it are visible; a null element
			// throws when it is reached in TryGet.
			m_stack = stack;
		}
		/// <summary>
		/// get an property
		/// </summary>
		/// <typeparam name="T">type of property</typeparam>
		/// <param name="key">name of property</param>
		/// <returns>value</returns>
		public T Get<T>(PropertyID<T> key)
		{
			T r; this.TryGet(key, out r); return r;
		}
		/// <summary>
		/// get an property
		/// </summary>
		/// <typeparam name="T">type of property</typeparam>
		/// <param name="key">name of property</param>
		/// <param name="defaultValue">value to retrive when property can't found</param>
		/// <returns>value</returns>
		public T Get<T>(PropertyID<T> key,T defaultValue)
		{
			T r; if (this.TryGet(key, out r)) return r;
			return defaultValue;
		}
		/// <summary>
		/// try get an property
		/// </summary>
		/// <typeparam name="T">type of property</typeparam>
		/// <param name="key">name of property</param>
		/// <param name="value">value</param>
		/// <returns>true: property set properly</returns>
		public bool TryGet<T>(PropertyID<T> key,out T value)
		{
			// Returns the first store that holds the key; e.g. with stores (user, defaults) where
			// both set it, the user value wins.
			for (int i = 0; i < m_stack.Length; i++)
			{

				if (m_stack[i].TryGet(key, out value)) return true;
			}
			value = default(T);
			return false;
		}
	}
}
