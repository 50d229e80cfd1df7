using System;

namespace Evdavik.Destiny
{
  /// <summary>
  /// Base of generators that produce 32 random bits per step: every draw of Generator is derived
  /// from NextUInt. Reset restores the state the seed gave.
  /// </summary>
  public abstract class UInt32Generator : Generator
  {
    private const double UIntToDouble = 1.0 / 4294967296.0;
    private readonly uint seed;
    private uint bitBuffer;
    private int bitCount;

    protected UInt32Generator(int seed)
    {
      this.seed = (uint)Math.Abs(seed);
    }

    protected void Init()
    {
      Seed(seed);
      bitCount = 0;
    }

    /// <summary>Sets the state from the seed.</summary>
    protected abstract void Seed(uint seed);

    public abstract uint NextUInt();

    public override int? InitialSeed => (int)seed;
    public override bool CanReset => true;
    public override bool Reset() { Init(); return true; }

    public override int Next()
    {
      int r;
      while ((r = (int)(NextUInt() >> 1)) == int.MaxValue) { }
      return r;
    }

    public override int Next(int maxValue)
    {
      if (maxValue < 0) throw new ArgumentOutOfRangeException(nameof(maxValue));
      return (int)(NextDouble() * maxValue);
    }

    public override int Next(int minValue, int maxValue)
    {
      if (maxValue < minValue) throw new ArgumentOutOfRangeException(nameof(maxValue));
      return minValue + (int)(NextDouble() * ((long)maxValue - minValue));
    }

    /// <summary>A number in [0, 1).</summary>
    public override double NextDouble() => NextUInt() * UIntToDouble;
    public override double NextDouble(double maxValue) => NextDouble() * maxValue;
    public override double NextDouble(double minValue, double maxValue) => minValue + NextDouble() * (maxValue - minValue);

    public override bool NextBoolean()
    {
      if (bitCount == 0) { bitBuffer = NextUInt(); bitCount = 32; }
      bitCount--;
      var bit = (bitBuffer & 1) == 1;
      bitBuffer >>= 1;
      return bit;
    }

    public override void NextBytes(byte[] buffer)
    {
      if (buffer == null) throw new ArgumentNullException(nameof(buffer));
      for (int i = 0; i < buffer.Length; i += 4)
      {
        var w = NextUInt();
        for (int j = 0; j < 4 && i + j < buffer.Length; j++, w >>= 8) buffer[i + j] = (byte)w;
      }
    }
  }

  /// <summary>
  /// Mersenne Twister MT19937 (Matsumoto and Nishimura, 1998), period 2^19937 - 1, seeded with the
  /// reference init_genrand.
  /// </summary>
  public class MT19937Generator : UInt32Generator
  {
    private const int N = 624, M = 397;
    private readonly uint[] mt = new uint[N];
    private int mti;

    public MT19937Generator() : this(Environment.TickCount) { }
    public MT19937Generator(int seed) : base(seed) { Init(); }

    protected override void Seed(uint seed)
    {
      mt[0] = seed;
      for (mti = 1; mti < N; mti++)
        mt[mti] = unchecked(1812433253u * (mt[mti - 1] ^ (mt[mti - 1] >> 30)) + (uint)mti);
    }

    public override uint NextUInt()
    {
      if (mti >= N)
      {
        for (int k = 0; k < N; k++)
        {
          var y = (mt[k] & 0x80000000u) | (mt[(k + 1) % N] & 0x7fffffffu);
          mt[k] = mt[(k + M) % N] ^ (y >> 1) ^ ((y & 1) != 0 ? 0x9908b0dfu : 0u);
        }
        mti = 0;
      }
      var r = mt[mti++];
      r ^= r >> 11;
      r ^= (r << 7) & 0x9d2c5680u;
      r ^= (r << 15) & 0xefc60000u;
      return r ^ (r >> 18);
    }
  }

  /// <summary>
  /// Additive lagged Fibonacci generator x(n) = x(n-24) + x(n-55) mod 2^32 (Knuth), its 55 start
  /// values filled from the seed by a linear congruential generator.
  /// </summary>
  public class ALFGenerator : UInt32Generator
  {
    private const int LongLag = 55, ShortLag = 24;
    private readonly uint[] x = new uint[LongLag];
    private int i;

    public ALFGenerator() : this(Environment.TickCount) { }
    public ALFGenerator(int seed) : base(seed) { Init(); }

    protected override void Seed(uint seed)
    {
      var s = seed;
      for (int k = 0; k < LongLag; k++)
        x[k] = s = unchecked(1664525u * s + 1013904223u);
      i = 0;
    }

    public override uint NextUInt()
    {
      // x[i] holds x(n-55), x[(i + 31) % 55] holds x(n-24).
      var r = unchecked(x[i] + x[(i + LongLag - ShortLag) % LongLag]);
      x[i] = r;
      i = (i + 1) % LongLag;
      return r;
    }
  }
}
