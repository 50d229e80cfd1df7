/*
 * Registry of named generator factories plus one shared Random that supplies a fresh seed for
 * every generator it creates. The static constructor places an instance in Central under Key,
 * which is the instance BetaDistribution's default constructor fetches. A new instance registers
 * only "Standard", which is also its default. When a seed string is set, or is found under "seed"
 * in the app settings, the seed sequence, and so the generators' seeds, repeat between runs.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Destiny
{
    public class Randomizer
    {
        public delegate Generator Creator(int seed);

        string m_seed;

        private readonly Dictionary<string, Creator> m_generators;
        private string m_DefaultGenerator;
        private Creator m_DefaultCreator;

        public readonly static CentralKey<Randomizer> Key;

        static Randomizer()
        {
            Key = "Randomizer";
            Central.Instance.Set(Key, new Randomizer());
        }

        public Randomizer()
        {
            // ResetSeed runs before m_generators exists, which works because it reads only Seed.
            ResetSeed();

            // Generator names are matched case-insensitively.
            m_generators = new Dictionary<string, Creator>(StringComparer.OrdinalIgnoreCase);

            m_generators.Add("Standard", seed => new StandardGenerator(seed));

            DefaultGenerator = "Standard";
        }


        public string DefaultGenerator
        {
            get
            {
                return m_DefaultGenerator;
            }

            set
            {
                Creator creator;

                // An unknown name throws and leaves the previous default in place.
                if (m_generators.TryGetValue(value, out creator))
                {
                    m_DefaultGenerator = value;
                    m_DefaultCreator = creator;
                }
                else
                {
                    throw new ArgumentOutOfRangeException("DefaultGenerator "+value+" not defined");
                }
            }
        }

        public string Seed
        {
            get
            {
                // An explicitly set seed takes precedence; otherwise the "seed" app setting is
                // used, which may be absent.
                return m_seed
                    ?? System.Configuration.ConfigurationSettings.AppSettings.Get("seed");
        }
            set
            {
                m_seed = value;
                this.ResetSeed();
            }
        }

        public void ResetSeed()
        {
            var seed = Seed;

            if (!string.IsNullOrEmpty(seed))
            {
                // int.Parse throws if the seed text is not an integer.
                m_RndSeed = new Random(int.Parse(seed));
            }
            else
            {
                m_RndSeed = new Random();
            }
        }

        public void RegisterGenerator(string name, Creator creator)
        {
            // Dictionary.Add throws if the name is already registered, ignoring case.
            m_generators.Add(name, creator);
        }

        private int GetSeed()
        {
            // Seeds lie in 0 to int.MaxValue - 1.
            return m_RndSeed.Next(int.MaxValue);
        }

        public Generator GetDefaultGenerator()
        {
            return m_DefaultCreator(GetSeed());
        }

        public Generator GetGenerator(string generator)
        {
            // An unregistered name throws KeyNotFoundException.
            return m_generators[generator](GetSeed());
        }

        public IEnumerable<string> GeneratorNames()
        {
            return m_generators.Keys;
        }

        private Random m_RndSeed;
    }
}
