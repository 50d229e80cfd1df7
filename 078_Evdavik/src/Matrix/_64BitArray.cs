/*
 * Keeps 64 boolean flags in one ulong, bit n holding flag n; all start cleared.
 */
namespace Evdavik.Matrix
{
	public sealed class _64BitArray
	{
		ulong buf;
		public bool this[int index]
		{
			get { return (buf & (1UL<<index)) != 0; }
		}
		public void Set(int index)
		{
			buf |= 1UL<<index;
		}
		public void Clear( int index )
		{
			buf &= ~( 1UL<<index );
		}
		public void ClearAll()
		{
			buf = 0UL;
		}
	}
}
