using System;

namespace Evdavik.Destiny
{
  /// <summary>
  /// <para>Implements the Marsaglia' Xorshift 128 generator for pseudo-random numbers.</para>
  /// <para>This implementation is based on the public domain code for <a href="http://www.jstatsoft.org/v08/i14/paper">XorShift generators</a>.</para>
  /// <para>Marsaglia' Xorshift 128 generator has a period of 2^128 - 1.</para>
  /// <para><see cref="XorShift128Generator.Next()"/> returns numbers below <see cref="Int32.MaxValue"/>. To include <see cref="Int32.MaxValue"/> use <see cref="XorShift128Generator.NextInclusiveMaxValue"/>&#160;instead.</para>
  /// </summary>
  /// <example>
  /// <code>
  /// XorShift128Generator gen = new XorShift128Generator(1);
  /// uint[] arr = new uint[1000];
  /// for (int i = 0; i &lt; arr.Length; i++)
  ///     arr[i] = gen.NextUInt();
  ///
  /// foreach (var item in arr)
  ///     Console.Write("{0}, ", item);
  /// </code>
  /// </example>
  public class XorShift128Generator : Generator
  {
    #region Fields

    /// <summary>
    /// The three fixed words fill y, z and w, so only x depends on the seed. The 128-bit state is
    /// therefore never all zero, even when the seed is 0.
    /// </summary>
    private const UInt32 SeedY = 362436069;
    private const UInt32 SeedZ = 521288629;
    private const UInt32 SeedW = 88675123;

    // 1/2^31 and 1/2^32, map integers into [0,1)
    private const Double IntToDoubleMultiplier = 4.656612873077393E-10;
    /// <summary>
    /// Worked example: the largest 32-bit value, 4294967295, times 2.3283064365386963E-10 is about
    /// 0.99999999977. The 31-bit maximum, 2147483647, times 4.656612873077393E-10 is about
    /// 0.9999999995. Both stay below 1.
    /// </summary>
    private const Double UIntToDoubleMultiplier = 2.3283064365386963E-10;

    /// <summary>
    /// x, y, z and w hold the 128-bit state. Each step shifts them down one place and builds a new
    /// w from the old x and w.
    /// </summary>
    private UInt32 x;
    private UInt32 y;
    private UInt32 z;
    private UInt32 w;
    /// <summary>
    /// The seed is kept so that Reset can rebuild exactly the starting state.
    /// </summary>
    private UInt32 seed;

    // to speed up booleans a little, we'll store the leftover bits here
    private UInt32 bitBuffer;

    /// <summary>
    /// Counts the unused bits left in bitBuffer. At 0 the next NextBoolean call draws a fresh word.
    /// </summary>
    private Int32 bitCount;

    #endregion Fields

    public override Int32? InitialSeed
    {
      get { return (Int32)this.seed; }
    }

    #region Construction and Destruction

    /// <summary>
    /// Environment.TickCount can be negative, so its absolute value is taken before it becomes the
    /// seed.
    /// </summary>
    public XorShift128Generator() : this((UInt32)Math.Abs(Environment.TickCount)) { }

    /// <summary>
    /// Negative seeds are folded to their absolute value, so seed and -seed give the same sequence.
    /// Math.Abs throws OverflowException for Int32.MinValue.
    /// </summary>
    public XorShift128Generator(Int32 seed) : this((UInt32)Math.Abs(seed))
    {
    }

    [CLSCompliant(false)]
    public XorShift128Generator(UInt32 seed)
    {
      this.seed = seed;

      // The state is derived only from the seed, so the constructor and Reset share this one
      // routine.
      this.ResetGenerator();
    }
    #endregion Construction and Destruction
    #region Methods

    private void ResetGenerator()
    {
      x = seed;
      y = SeedY;
      z = SeedZ;
      w = SeedW;

      // Clearing the bit buffer makes NextBoolean after a Reset repeat the same bits it gave after
      // construction.
      bitBuffer = 0;
      bitCount = 0;
    }
    /// <summary>
    /// Returns a random number in inclusive range [<see cref="UInt32.MinValue"/>,<see cref="UInt32.MaxValue"/>].
    /// </summary>
    /// <returns>A <see cref="UInt32"/> number.</returns>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// uint[] arr = new uint[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.NextUInt();
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public UInt32 NextUInt()
    {
      // Xorshift step: t = x ^ (x << 11), rotate the words, then w = w ^ (w >> 19) ^ t ^ (t >> 8).
      // Every method repeats this step inline, so the shift amounts must stay identical
      // everywhere.
      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      // The assignment stores the new w, and that same value is returned.
      return this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)));
    }
    /// <summary>
    /// Returns a nonnegative random number in inclusive range [0,<see cref="Int32.MaxValue"/>].
    /// </summary>
    /// <returns>An <see cref="Int32"/> number.</returns>
    /// <seealso cref="Next()"/>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// int[] arr = new int[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.NextInclusiveMaxValue();
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public Int32 NextInclusiveMaxValue()
    {
      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      // Shifting right by one keeps 31 bits. For example w = 0xFFFFFFFF gives 2147483647, which is
      // why this variant can return Int32.MaxValue.
      return unchecked((Int32)((this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)))) >> 1));
    }
    #endregion Methods

    #region Properties

    public override Boolean CanReset
    {
      get { return true; }
    }

    public override Boolean Reset()
    {
      this.ResetGenerator();
      return true;
    }

    #endregion Properties
    #region IRandomGenerator Implementation

    /// <summary>
    /// Returns a nonnegative random number.
    /// </summary>
    /// <returns>
    /// A 32-bit signed integer greater than or equal to 0 and less than <see cref="Int32"/>.MaxValue.
    /// </returns>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// int[] arr = new int[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.Next();
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public override Int32 Next()
    {
      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      var res = unchecked((Int32)((this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)))) >> 1));

      // Int32.MaxValue is excluded, so draw again
      if (res == Int32.MaxValue)
      {
        // Each retry uses up one more state step, about once in 2^31 draws. After that, the
        // sequence runs one step ahead of NextInclusiveMaxValue.
        return Next();
      }
      return res;
    }
    /// <summary>
    /// Returns a nonnegative random number less than the specified maximum.
    /// </summary>
    /// <param name="maxValue">The exclusive upper bound of the random number to be generated. <paramref name="maxValue"/> must be greater than or equal to 0. </param>
    /// <exception cref="ArgumentOutOfRangeException"><paramref name="maxValue"/> is less than 0.</exception>
    /// <returns>
    /// A 32-bit signed integer greater than or equal to 0, and less than <c>maxValue.</c>
    /// </returns>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// int[] arr = new int[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.Next(1000000);
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public override Int32 Next(Int32 maxValue)
    {
      // maxValue 0 is accepted and always yields 0.
      if (maxValue < 0)
      {
        var exceptionText = String.Format(null, ExceptionMessages.ArgumentOutOfRangeGreaterEqual,
                        "maxValue", "0");
        throw new ArgumentOutOfRangeException("maxValue", maxValue, exceptionText);
      }

      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      unchecked
      {
        // A 31-bit fraction of maxValue, cut toward zero. For example maxValue 10 with a shifted
        // value of 1073741824 gives 0.5 * 10 = 5.
        return (Int32)((Int32)((this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)))) >> 1) * IntToDoubleMultiplier * maxValue);
      }
    }
    /// <summary>
    /// Returns a random number within the specified range.
    /// </summary>
    /// <param name="minValue">The inclusive lower bound of the random number returned. </param>
    /// <param name="maxValue">The exclusive upper bound of the random number returned. <paramref name="maxValue"/> must be greater than or equal to <paramref name="minValue"/>. </param>
    /// <exception cref="ArgumentOutOfRangeException"><paramref name="maxValue"/> is less than <paramref name="minValue"/>.</exception>
    /// <returns>
    /// A 32-bit signed integer greater than or equal to <paramref name="minValue"/> and less than <paramref name="maxValue"/>. If <paramref name="minValue"/> equals <paramref name="maxValue"/>, <paramref name="minValue"/> is returned.
    /// </returns>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// int[] arr = new int[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.Next(-1000000, 1000000);
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public override Int32 Next(Int32 minValue, Int32 maxValue)
    {
      // Equal bounds are allowed; range is then 0 and minValue comes back.
      if (minValue > maxValue)
      {
        var exceptionText = String.Format(null, ExceptionMessages.ArgumentOutOfRangeGreaterEqual,
                        "maxValue", "minValue");
        throw new ArgumentOutOfRangeException("maxValue", maxValue, exceptionText);
      }

      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      UInt32 value = this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)));

      // The span can wrap: min -2000000000 and max 2000000000 give 4000000000, which wraps to
      // -294967296.
      Int32 range = maxValue - minValue;

      // if range is negative, it's so large as to overflow, so we'll use uint
      if (range < 0)
      {
        // Here the span is computed in double and all 32 bits are used with the 1/2^32 multiplier,
        // so no wrap occurs.
        return minValue + (Int32)(value * UIntToDoubleMultiplier * ((Double)maxValue - (Double)minValue));
      }

      // A range that fits in Int32 uses the 31-bit fraction, as Next(maxValue) does.
      return minValue + (Int32)((value >> 1) * IntToDoubleMultiplier * range);
    }
    /// <summary>
    /// Returns a random floating-point number that is greater than or equal to 0.0, and less than 1.0.
    /// </summary>
    /// <returns>A double-precision floating point number that is greater than or equal to 0.0, and less than 1.0.</returns>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// double[] arr = new double[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.NextDouble();
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public override Double NextDouble()
    {
      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      // Only 2^31 distinct results are possible, spaced about 4.66E-10 apart.
      return (Int32)((this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)))) >> 1) * IntToDoubleMultiplier;
    }
    /// <summary>
    /// <para>Returns a random floating-point number that is greater than or equal to 0.0, and less than maxValue.</para>
    /// <para><b>See remarks section about limited mangnitude of double numbers this mehtod can return.</b></para>
    /// </summary>
    /// <param name="maxValue">The exclusive upper bound of the random number returned. <paramref name="maxValue"/> must be greater than or equal to 0.0.</param>
    /// <exception cref="ArgumentOutOfRangeException"><paramref name="maxValue"/> is less than 0.0.</exception>
    /// <returns>
    /// <para>A double-precision floating point number that is greater than or equal to 0.0, and less than maxValue.</para>
    /// </returns>
    /// <remarks>
    /// <para>For better distribution of values better the <see cref="NextDouble()"/>can be used instead or mixed with this method.</para>
    /// </remarks>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// double[] arr = new double[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.NextDouble(Double.MaxValue);
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public override Double NextDouble(Double maxValue)
    {
      if (maxValue < 0.0d)
      {
        var exceptionText = String.Format(null, ExceptionMessages.ArgumentOutOfRangeGreaterEqual,
                        "maxValue", "0.0");
        throw new ArgumentOutOfRangeException("maxValue", maxValue, exceptionText);
      }

      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      // Still only 2^31 distinct steps. With maxValue = Double.MaxValue, neighbouring results lie
      // very far apart.
      return unchecked((Int32)((this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)))) >> 1) * IntToDoubleMultiplier * maxValue);
    }
    /// <summary>
    /// <para>Returns a random floating-point number that is greater than or equal to minValue, and less than maxValue.</para>
    /// <para><b>See remarks section about limited mangnitude of double numbers this mehtod can return.</b></para>
    /// </summary>
    /// <param name="minValue">The inclusive lower bound of the random number returned.</param>
    /// <param name="maxValue">The exclusive upper bound of the random number returned. <paramref name="maxValue"/> must be greater than or equal to <paramref name="minValue"/>.</param>
    /// <exception cref="ArgumentOutOfRangeException"><paramref name="maxValue"/> is less than <paramref name="minValue"/>.</exception>
    /// <returns>
    /// <para>A double-precision floating point number that is greater than or equal to minValue, and less than maxValue.</para>
    /// </returns>
    /// <exception cref="ArgumentException">The <c>range</c> is larger than <see cref="Double.MaxValue"/>.</exception>
    /// <remarks>
    /// <para>For better distribution of values better the <see cref="NextDouble()"/>can be used instead or mixed with this method.</para>
    /// </remarks>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// double[] arr = new double[1000];
    /// for (int i = 0; i &lt; arr.Length; i++)
    ///     arr[i] = gen.NextDouble(-21494967295, 42949672295);
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public override Double NextDouble(Double minValue, Double maxValue)
    {
      if (minValue > maxValue)
      {
        var exceptionText = String.Format(null, ExceptionMessages.ArgumentOutOfRangeGreaterEqual,
                        "maxValue", "minValue");
        throw new ArgumentOutOfRangeException("maxValue", maxValue, exceptionText);
      }

      Double range = maxValue - minValue;
      // For example minValue = -Double.MaxValue and maxValue = Double.MaxValue overflow to
      // infinity; that case is rejected here before any state is used.
      if (range == Double.PositiveInfinity)
      {
        throw new ArgumentException(String.Format(null, ExceptionMessages.ArgumentRangeLessEqual,
                    "minValue", "maxValue", "Double.MaxValue"));
      }

      UInt32 t = this.x ^ (this.x << 11);
      this.x = this.y; this.y = this.z; this.z = this.w;

      UInt32 value = this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)));

      return minValue + (Int32)(value >> 1) * IntToDoubleMultiplier * range;
    }

    /// <summary>
    /// Returns a random Boolean.
    /// </summary>
    /// <returns>
    /// True or False, chosen at random (about a 50% chance of each value).
    /// </returns>
    /// <remarks>The implementation makes use of bit-level detailing over the number sequence.</remarks>
    public override Boolean NextBoolean()
    {
      // When the buffer is empty, a fresh 32-bit word is drawn and its lowest bit is returned at
      // once.
      if (this.bitCount == 0)
      {
        UInt32 t = this.x ^ (this.x << 11);
        this.x = this.y; this.y = this.z; this.z = this.w;

        this.bitBuffer = this.w = (this.w ^ (this.w >> 19) ^ (t ^ (t >> 8)));
        // 32 - 1 = 31 bits remain after the first one is used.
        this.bitCount = sizeof(Int32) * 8 - 1;

        return (this.bitBuffer & 1) == 1;
      }

      this.bitCount--;
      // The shift comes before the test, so each call uses the next higher bit; one word serves 32
      // calls.
      return ((this.bitBuffer >>= 1) & 1) == 1;
    }
    /// <summary>
    /// Fills the byte array with random byte values from the random number generator.
    /// </summary>
    /// <param name="buffer">An array of bytes to contain random numbers.</param>
    /// <example>
    /// <code>
    /// XorShift128Generator gen = new XorShift128Generator(1);
    /// byte[] arr = new byte[1000];
    /// gen.NextBytes(arr);
    ///
    /// foreach (var item in arr)
    ///     Console.Write("{0}, ", item);
    /// </code>
    /// </example>
    public override void NextBytes(Byte[] buffer)
    {
      if (buffer == null)
      {
        var exceptionText = String.Format(null, ExceptionMessages.ArgumentNull, "buffer");
        throw new ArgumentNullException("buffer", exceptionText);
      }

      // Local copies of the state are used and written back at the end. bitBuffer is not touched,
      // so pending boolean bits survive.
      UInt32 x = this.x;
      UInt32 y = this.y;
      UInt32 z = this.z;
      UInt32 w = this.w;

      Int32 i = 0;
      // Only full 4-byte groups go through this loop. For Length 10, two words fill bytes 0 to 7
      // and the tail writes bytes 8 and 9. An empty buffer leaves the state unchanged.
      while (i < buffer.Length - 3)
      {
        UInt32 t = x ^ (x << 11);
        x = y; y = z; z = w;
        w ^= (w >> 19) ^ (t ^ (t >> 8));

        // Each word is written low byte first.
        buffer[i++] = (Byte)w;
        buffer[i++] = (Byte)(w >> 8);
        buffer[i++] = (Byte)(w >> 16);
        buffer[i++] = (Byte)(w >> 24);
      }
      // The tail uses up one whole word even when only 1 to 3 of its bytes are stored.
      if (i < buffer.Length)
      {
        UInt32 t = x ^ (x << 11);
        x = y; y = z; z = w;
        w ^= (w >> 19) ^ (t ^ (t >> 8));

        buffer[i++] = (Byte)w;

        if (i < buffer.Length)
        {
          buffer[i++] = (Byte)(w >> 8);

          if (i < buffer.Length)
          {
            buffer[i++] = (Byte)(w >> 16);

            if (i < buffer.Length)
            {
              buffer[i] = (Byte)(w >> 24);
            }
          }
        }
      }

      this.x = x;
      this.y = y;
      this.z = z;
      this.w = w;
    }
    #endregion IRandomGenerator Implementation
  }
}
