/*
 * Stores a variable-length sequence of bits packed 32 per int block, with bit i at bit (i & 31) of
 * block i >> 5, and offers indexing, appending, resizing, counting, enumeration of set and clear
 * positions, and blockwise set operations. Allocated block arrays hold at least one block even for
 * length zero. Most operations rely on one invariant: bits of the last block at or above BitLength
 * stay zero. The BitLength setter, SetAllToTrue and operator ~ mask with UppermostMask to keep it,
 * while Trues, IsAllFalse, == and the hash code read whole blocks and depend on it. Operations
 * taking another bit array require an equal BitLength, and those taking raw blocks require an
 * equal block count; otherwise they throw InvalidOperationException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;

namespace Evdavik.Matrix
{
    /// <summary>
    /// The debugger shows the ToString text, which lists the indexes of the set bits.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("{ToString()}")]
    public class BitArrayList : IEquatable<BitArrayList>, IReadOnlyBitArray
    {
        /// <summary>
        /// Packed bit storage holding 1 + ((BitLength - 1) &gt;&gt; 5) blocks for a nonzero length,
        /// so 32 bits need 1 block and 33 bits need 2.
        /// </summary>
        private int[] data;
        /// <summary>
        /// Number of valid bits, which can be less than 32 * data.Length; the unused high bits of
        /// the last block are kept zero.
        /// </summary>
        int m_bitlength;

        public BitArrayList(int length, bool bInitialValue=false)
        {
            if (length < 0)
            {
                throw new InvalidOperationException();
            }
            // Length zero still gets one block so that the last-block logic in SetAllToTrue and
            // operator ~ has an element to work on.
            this.data = (length == 0) ? new int[1] : new int[1 + ((length - 1) >> 5)];
            this.m_bitlength = length;
            if (bInitialValue)
            {
                // A new int array is already all zero, so only the true case needs work.
                SetAllToTrue();
            }
        }

        public BitArrayList(int length, int[] data)
        {
            if (length < 0)
            {
                throw new InvalidOperationException();
            }
            // For length 0, (0 - 1) >> 5 is -1, so any array passes, even an empty one.
            if (data.Length < 1 + ((length - 1) >> 5))
            {
                throw new InvalidOperationException("not enough data");
            }

            this.m_bitlength = length;
            // The caller's array itself is stored, not copied, so later writes through either
            // reference are seen by both.
            this.data = data;
        }

        public BitArrayList(int length, int data)
        {
            // A length below 32 fits entirely in the single block that is allocated here.
            if (length < 0 || length >= 32)
            {
                throw new InvalidOperationException();
            }

            this.m_bitlength = length;
            this.data = new int[1];
            this.data[0] = data;
        }

        public BitArrayList(IReadOnlyBitArray template)
            : this(template.BitLength)
        {
            // Copies exactly this.data.Length blocks through GetBlock, so the template must expose
            // at least that many.
            this.CopyFrom(template);
        }

        int IReadOnlyBitArray.BitCount
        {
            // The interface's bit count is the number of set bits, as computed by Trues.
            get { return this.Trues; }
        }


        public int[] Data
        {
            // Returns the live array, so writes through it change this list directly.
            get { return this.data; }
        }

        public int BlockLength
        {
            get { return this.data.Length; }
        }

        public int GetBlock(int index)
        {
            return this.data[index];
        }

        public void SetData(int[] d)
        {
            // Replaces the storage without touching BitLength, so the caller must supply enough
            // blocks for the current length.
            this.data = d;
        }

        public void CopyFrom(int[] d)
        {
            // Copies d.Length blocks. A longer d runs past the end of data and throws, while a
            // shorter one leaves the remaining blocks as they were.
            for (int a = 0; a < d.Length; a++)
            {
                this.data[a] = d[a];
            }
        }

        public void CopyFrom(IReadOnlyList<int> d)
        {
            // Copies this list's block count from d, so d needs at least that many entries.
            for (int a = 0; a < this.data.Length; a++)
            {
                this.data[a] = d[a];
            }
        }

        public void CopyFrom(IReadOnlyBitArray d)
        {
            for (int a = 0; a < this.data.Length; a++)
            {
                this.data[a] = d.GetBlock(a);
            }
        }

        public void CopyTo(int[] target)
        {
            if (target.Length!=this.BlockLength)
            {
                throw new InvalidOperationException("size mismatch");
            }
            for (int a = 0; a < data.Length; a++)
            {
                target[a] = this.data[a];
            }
        }


        public bool this[int index]
        {
            get
            {
                // index >> 5 picks the block and index & 0x1F picks the bit, so index 37 is block
                // 1, bit 5. Only the array bounds are checked, so callers must keep the index
                // below BitLength to leave the padding bits zero.
                return ((this.data[index >> 5] & (1 << (index & 0x1F))) != 0);
            }
            set
            {
                if (value)
                {
                    this.data[index >> 5] |= (1 << (index & 0x1F));
                }
                else
                {
                    // The complemented mask clears this one bit and leaves the other 31 unchanged.
                    this.data[index >> 5] &= ~(1 << (index & 0x1F));
                }
            }
        }

        public bool Get(int index)
        {
            return this[index];
        }

        public void Add(bool enabled)
        {
            // A nonzero length that is a multiple of 32 means every existing block is full, so one
            // more block is added.
            if (this.m_bitlength != 0 && (this.m_bitlength & 0x1F) == 0)
            {
                int[] new_data = new int[this.data.Length + 1];
                Array.Copy(this.data, new_data, this.data.Length);

                this.data = new_data;
            }

            if (enabled)
            {
                // m_bitlength is still the new bit's index here, so the write comes before the
                // increment. For example, at length 32 a second block is added and bit 32 goes to
                // block 1, bit 0.
                this[this.m_bitlength] = true;
            }
            this.m_bitlength++;
        }

        public void AddMany(int Count, bool Value)
        {
            int bits = this.BitLength;
            // Growing through the BitLength setter allocates blocks as needed and leaves the new
            // bits false, so only a true value needs the loop.
            this.BitLength += Count;
            if (Value)
            {
                for (int a = 0; a < Count; a++)
                {
                    this[bits++] = true;
                }
            }
        }


        public void AddRange(IEnumerable<bool> values)
        {
            int bits = this.BitLength;
            // The sequence is enumerated twice, once by Count() and once by foreach, so it must
            // produce the same items both times.
            this.BitLength += values.Count();
            foreach (var f in values)
            {
                if (f)
                {
                    this[bits] = true;
                }
                bits++;
            }
        }



        public int BitLength
        {
            get { return this.m_bitlength; }
            set
            {
                if (value < 0)
                {
                    throw new InvalidOperationException();
                }
                if (value != m_bitlength)
                {
                    if (value == 0)
                    {
                        // A length of zero resets the storage to a single cleared block.
                        this.data = new int[1];
                    }
                    else if (this.m_bitlength - 1 >> 5 != value - 1 >> 5)
                    {
                        int[] new_data = new int[1 + ((value - 1) >> 5)];
                        // Copying the shorter length keeps existing bits when growing and drops
                        // whole blocks when shrinking.
                        Array.Copy(this.data, new_data, Math.Min(this.data.Length, new_data.Length));
                        this.data = new_data;
                    }

                    this.m_bitlength = value;
                    if (value > 0)
                    {
                        // Clears the bits of the new last block at or above the new length. For
                        // example, shrinking 40 to 35 keeps two blocks and ANDs block 1 with 7,
                        // clearing bits 35..39. Without this, those bits would come back as true
                        // after growing again and would be counted by Trues.
                        this.data[(value - 1) >> 5] &= this.UppermostMask;
                    }

                }
            }
        }

        public void SetAllToTrue()
        {
            int last = this.data.Length - 1;
            for (int a = 0; a < last; a++)
            {
                // Every block except the last is fully inside the length, so all 32 of its bits
                // are set.
                this.data[a] = unchecked((int)0xffffffff);
            }
            // The last block gets only its valid bits. For length 0 the mask is 0, so nothing is
            // set.
            this.data[last] = this.UppermostMask;
        }


        public void SetAllToFalse()
        {
            for (int a = 0; a < this.data.Length; a++)
            {
                this.data[a] = 0;
            }
        }

        public int Trues
        {
            get
            {
                int trues = 0;
                for (int array = 0; array < this.data.Length; array++)
                {
                    unchecked
                    {
                        // The cast to uint makes >> shift in zeros. An arithmetic shift on a
                        // negative int would keep the sign bit set, and the loop would never end.
                        uint tmp = (uint)this.data[array];
                        while (tmp != 0)
                        {
                            // A zero low byte is skipped in one step, and otherwise single bits
                            // are tested. For example, 0x100 takes one 8-bit skip, then one bit
                            // test that counts 1.
                            if ((tmp & 0xff) == 0)
                            {
                                tmp >>= 8;
                            }
                            else
                            {
                                if ((tmp & 1) != 0)
                                {
                                    trues++;
                                }
                                tmp >>= 1;
                            }
                        }
                    }
                }

                return trues;
            }
        }

        /// <summary>
        /// Counts the set bits of a single mask with the same byte-skipping loop that Trues uses
        /// for each block.
        /// </summary>
        static int BitCountNaive(int Mask)
        {
            int trues = 0;
            unchecked
            {
                uint tmp = (uint)Mask;
                while (tmp != 0)
                {
                    if ((tmp & 0xff) == 0)
                    {
                        tmp >>= 8;
                    }
                    else
                    {
                        if ((tmp & 1) != 0)
                        {
                            trues++;
                        }
                        tmp >>= 1;
                    }
                }
            }
            return trues;
        }



        public static int BitCount(int Mask)
        {
            unchecked
            {
                uint v = (uint)Mask;
                int c = 0;
                while (v != 0)
                {
                    // v & (v - 1) clears the lowest set bit, so the loop runs once per set bit.
                    // For example, 12 (1100) becomes 8 (1000) and then 0, giving a count of 2.
                    v &= v - 1;
                    c += 1;
                }
                return c;
            }
        }


        public static IEnumerable<int> BitList(int mask)
        {

            unchecked
            {
                // n tracks the position of the current low bit and advances by 8 on a skipped zero
                // byte. Positions come out in ascending order, so mask 0x101 yields 0 and then 8,
                // and mask -1 yields 0 through 31.
                uint tmp = (uint)mask;
                int n = 0;
                while (tmp != 0)
                {
                    if ((tmp & 0xff) == 0)
                    {
                        n += 8;
                        tmp >>= 8;
                    }
                    else
                    {
                        if ((tmp & 1) != 0)
                        {
                            yield return n;
                        }
                        n++;
                        tmp >>= 1;
                    }
                }
            }
        }

        public bool IsAllFalse
        {
            get
            {
                // A whole-block test is enough only because the padding bits above BitLength are
                // kept zero.
                for (int i = 0; i < data.Length; i++)
                {
                    if (data[i] != 0)
                    {
                        return false;
                    }
                }
                return true;
            }

        }

        public IEnumerable<int> TrueIndexes
        {
            get
            {
                unchecked
                {
                    for (int i = 0; i < this.data.Length; i++)
                    {
                        uint tmp = (uint)this.data[i];
                        // n starts at the index of the block's bit 0, so block 2 starts at 64, and
                        // indexes are yielded in ascending order across blocks.
                        int n = i << 5;
                        while (tmp != 0)
                        {
                            if ((tmp & 0xff) == 0)
                            {
                                n += 8;
                                tmp >>= 8;
                            }
                            else
                            {

                                if ((tmp & 1) != 0)
                                {
                                    yield return n;
                                }
                                n++;
                                tmp >>= 1;
                            }
                        }

                    }
                }
            }
        }

        public IEnumerable<int> FalseIndexes
        {
            get
            {
                unchecked
                {
                    int array = 0;
                    while (array < this.data.Length)
                    {
                        // The block is zero-extended, so shifts bring in zeros and tmp reaches 0
                        // once the remaining bits are clear.
                        ulong tmp = (uint)this.data[array];
                        int n = array << 5;
                        // Stopping at BitLength keeps the zero padding of the last block from
                        // being reported as false, so a list of length 0 yields nothing.
                        int postLastBit = Math.Min(n + 32, this.BitLength);

                        while (n < postLastBit)
                        {
                            // Once tmp is zero, every index left up to postLastBit is false and is
                            // yielded without any more shifting.
                            if (tmp == 0)
                            {
                                do
                                {
                                    yield return n;
                                    n++;
                                }
                                while (n < postLastBit);
                                break;
                            }
                            // A byte of all ones has no false bit and is skipped. For length 10
                            // and block 0x3FD, bit 0 is set, bit 1 is yielded, and then tmp is
                            // 0xFF, so n jumps to 10 and only 1 is returned.
                            if ((tmp & 0xff) == 0xff)
                            {
                                n += 8;
                                tmp >>= 8;
                            }
                            else
                            {
                                if ((tmp & 1) == 0)
                                {
                                    yield return n;
                                }
                                n++;
                                tmp >>= 1;
                            }
                        }
                        array++;
                    }
                }
            }
        }

        public void Or(IReadOnlyBitArray other)
        {
            if (other.BitLength != this.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            // Blocks are combined from last to first; the order does not change the result.
            for (int a = data.Length; --a >= 0;)
            {
                this.data[a] |= other.GetBlock(a);
            }
        }

        public void Or(IReadOnlyList<int> other)
        {
            // The raw-block overloads check the block count, not the bit length.
            if (other.Count != this.data.Length)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            for (int a = data.Length; --a >= 0;)
            {
                this.data[a] |= other[a];
            }
        }

        public void Or(int[] other)
        {
            if (other.Length != this.data.Length)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            for (int a = data.Length; --a >= 0;)
            {
                this.data[a] |= other[a];
            }
        }
        public void And(IReadOnlyBitArray other)
        {
            if (other.BitLength != this.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            // Clears every bit of this list that is not set in other.
            for (int a = data.Length; --a >= 0;)
            {
                this.data[a] &= other.GetBlock(a);
            }
        }

        public bool Match(IReadOnlyBitArray other)
        {
            if (other.BitLength != this.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            // Returns true at the first block sharing a set bit, meaning the two lists intersect,
            // and returns false when no bit is common.
            for (int a = data.Length; --a >= 0;)
            {
                if ((this.data[a] & other.GetBlock(a)) != 0)
                {
                    return true;
                }
            }
            return false;
        }

        public bool Match(IReadOnlyList<int> other)
        {
            if (this.data.Length != other.Count)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            for (int a = data.Length; --a >= 0;)
            {
                if ((this.data[a] & other[a]) != 0)
                {
                    return true;
                }
            }
            return false;
        }

        public bool Match(int[] other)
        {
            if (this.data.Length != other.Length)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            for (int a = data.Length; --a >= 0;)
            {
                if ((this.data[a] & other[a]) != 0)
                {
                    return true;
                }
            }
            return false;
        }
        public BitArrayList Except(BitArrayList other)
        {
            if (this.m_bitlength != other.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            for (int a = data.Length; --a >= 0;)
            {
                // x ^ (x & y) equals x & ~y and removes the bits that other has. For example, 1100
                // with 1010 gives x & y = 1000, leaving 0100. This changes this instance and
                // returns it, while the operators build new lists.
                this.data[a] ^= (this.data[a] & other.data[a]);
            }
            return this;
        }

        #region operators
        public static BitArrayList operator &(BitArrayList b1, BitArrayList b2)
        {
            if (b1.m_bitlength != b2.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            // The result has the same length, and its padding stays zero as long as both inputs
            // keep theirs zero.
            BitArrayList barr = new BitArrayList(b1.m_bitlength);
            for (int a = barr.data.Length; --a >= 0;)
            {
                barr.data[a] = b1.data[a] & b2.data[a];
            }
            return barr;
        }

        /// <summary>
        /// Union
        /// </summary>
        public static BitArrayList operator |(BitArrayList b1, BitArrayList b2)
        {
            if (b1.m_bitlength != b2.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            BitArrayList barr = new BitArrayList(b1.m_bitlength);
            for (int a = barr.data.Length; --a >= 0;)
            {
                barr.data[a] = b1.data[a] | b2.data[a];
            }
            return barr;
        }

        public static BitArrayList operator ^(BitArrayList b1, BitArrayList b2)
        {
            if (b1.m_bitlength != b2.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            // A bit is set in the result where exactly one input has it.
            BitArrayList barr = new BitArrayList(b1.m_bitlength);
            for (int a = barr.data.Length; --a >= 0;)
            {
                barr.data[a] = b1.data[a] ^ b2.data[a];
            }
            return barr;
        }

        public static BitArrayList operator ~(BitArrayList b1)
        {
            BitArrayList barr = new BitArrayList(b1.m_bitlength);
            int last = barr.data.Length - 1;
            for (int i = 0; i < last; i++)
            {
                barr.data[i] = ~b1.data[i];
            }
            // Complementing turns the zero padding of the last block into ones, so it is masked
            // back. At length 35 only bits 0..2 of block 1 are kept, and at length 0 the block
            // becomes 0.
            barr.data[last] = ~b1.data[last] & b1.UppermostMask;
            return barr;
        }

        public static bool operator ==(BitArrayList b1, BitArrayList b2)
        {
            // If both are null, return true.
            if ((object)b1 == null)
            {
                return (object)b2 == null;
            }
            if ((object)b2 == null)
            {
                return false;
            }
            // Lists of different lengths throw instead of comparing unequal, and so do Equals and
            // Comparer.Equals, which go through this operator.
            if (b1.m_bitlength != b2.m_bitlength)
            {
                throw new InvalidOperationException("Size mismatch");
            }
            // Whole-block comparison is correct only because the padding bits above the length are
            // zero.
            for (int a = 0; a < b1.data.Length; a++)
            {
                if (b1.data[a] != b2.data[a])
                {
                    return false;
                }
            }
            return true;
        }

        public static bool operator !=(BitArrayList b1, BitArrayList b2)
        {
            return !(b1 == b2);
        }

        public override bool Equals(object obj)
        {
            // A non-BitArrayList becomes null through as, and == with one null operand returns
            // false.
            return this.Equals(obj as BitArrayList);
        }

        public bool Equals(BitArrayList list)
        {
            return this == list;
        }

        public override int GetHashCode()
        {
            // Uses only block 0 and the length, so equal lists hash alike, while lists that differ
            // only above bit 31 collide. The value follows the current bits, so a list must not
            // change while it is a key in a hash-based collection.
            return this.data[0] + this.m_bitlength;
        }


        public override string ToString()
        {
            // Bits 0 and 5 set gives "BitArray 0, 5", and an all-false list gives "BitArray " with
            // a trailing space.
            return "BitArray " + string.Join(", ", TrueIndexes);
        }

        internal int UppermostMask
        {
            get
            {
                // A nonzero multiple of 32 fills the last block completely, so all 32 bits are
                // valid (-1).
                if (this.BitLength > 0 && (this.BitLength & 0x1f) == 0)
                {
                    return -1;
                }
                // Otherwise the low (BitLength & 31) bits are set, so length 35 gives (1 << 3) - 1
                // = 7 and length 0 gives 0. Shifting in long makes length 31 give 0x7FFFFFFF
                // without int overflow.
                return ((int)((1L << (this.BitLength & 0x1f)) - 1L));
            }
        }

        #endregion

        /// <summary>
        /// Lets hash-based collections key on bit contents through == and the block-0 hash, so
        /// comparing keys of different lengths throws.
        /// </summary>
        public class Comparer : EqualityComparer<BitArrayList>
        {
            public override bool Equals(BitArrayList x, BitArrayList y)
            {
                return x == y;
            }

            public override int GetHashCode(BitArrayList x)
            {
                return x.GetHashCode();
            }
        }
    }
}
