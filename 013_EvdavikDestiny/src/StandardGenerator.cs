using System;

namespace Evdavik.Destiny
{
    /// <summary>
    /// The "Standard" generator of the Randomizer: System.Random with a known seed (without one,
    /// a seed from the clock), so it can be reset to the start of its sequence.
    /// </summary>
    public class StandardGenerator : Generator
    {
        private readonly int m_seed;
        private Random m_random;

        public StandardGenerator() : this(Math.Abs(Environment.TickCount)) { }

        public StandardGenerator(int seed)
        {
            m_seed = seed;
            m_random = new Random(seed);
        }

        public override int? InitialSeed => m_seed;
        public override bool CanReset => true;

        public override bool Reset()
        {
            m_random = new Random(m_seed);
            return true;
        }

        public override int Next() => m_random.Next();
        public override int Next(int maxValue) => m_random.Next(maxValue);
        public override int Next(int minValue, int maxValue) => m_random.Next(minValue, maxValue);
        public override double NextDouble() => m_random.NextDouble();
        public override double NextDouble(double maxValue) => m_random.NextDouble() * maxValue;
        public override double NextDouble(double minValue, double maxValue) => minValue + m_random.NextDouble() * (maxValue - minValue);
        public override bool NextBoolean() => m_random.Next(2) == 1;
        public override void NextBytes(byte[] buffer) => m_random.NextBytes(buffer);
    }
}
