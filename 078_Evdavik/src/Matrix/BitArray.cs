/*
 * Declares a read-only bit array view, by bit index and by block, plus a matrix mode enumeration.
 */
namespace Evdavik.Matrix
{
	public interface IReadOnlyBitArray
	{
		bool this[int index] { get; }
		int GetBlock(int index);
		int BlockLength { get; }
		int BitLength { get; }
		int BitCount { get; }
		void CopyTo(int[] target);
	}

	public enum matrixmode : int
	{
		general = 0,
		symmetric = 1,
		diagonal = 2,
	}
}
