/*
 * Typed key naming an extension service of type T, used with Extension.GetService; strings convert
 * to it implicitly.
 */
namespace Evdavik.Documents
{
	public class ExtensionKey<T> : Key<_Extension_, T> where T : class
	{
		#region --- CTOR & static methods ---
		public ExtensionKey(string name) : base(name) { }
		public static implicit operator ExtensionKey<T>(string name) { return new ExtensionKey<T>(name); }
		#endregion

	}
}
