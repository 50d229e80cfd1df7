/*
 * Sample holders for stochastic simulation. SimpleSampler keeps one number and keeps its flags in
 * step with that number, while MultiSampler keeps an array of numbers. Each records the Competence
 * it was created for, whose thread is what Constant.CreateBuffer compares.
 */
using Evdavik.Sim;
using System.Diagnostics;

namespace Evdavik.Destiny
{
    /// <summary>
    /// 
    /// einfaches Ergebnis einer Zufallsgenerierung 
    /// bei stochstischer Simulation
    /// 
    /// </summary>
    [DebuggerDisplay("SimpleSampler {number}")]
    public class SimpleSampler: IDoubleSampler
    {
        private double m_number;

        public SampleProperties properties { get ; set ; }

        public SimpleSampler(ICompetence competence)
        {
            Competence = competence;
        }

        public double number
        {
            get
            {
                return m_number;
            }

            set
            {
                m_number = value;
                // Every write marks the sampler as in use. The nonzero flag follows the value, so
                // writing 0 clears it.
                properties |= SampleProperties.inuse;
                if (value == 0)
                {
                    properties &= ~SampleProperties.nonzero;
                }
                else
                {
                    properties |= SampleProperties.nonzero;
                }
            }
        }

        public ICompetence Competence { get; }

        public int Length { get { return 1; } }

        /// <summary>
        /// Clears the number and the nonzero flag but leaves inuse set.
        /// </summary>
        public void Reset()
        {
            m_number = 0;
            properties &= ~SampleProperties.nonzero;
        }

        /// <summary>
        /// Empty means the nonzero flag is clear, that is, the last value was 0 or Reset ran, even
        /// when the sampler is in use.
        /// </summary>
        public bool IsEmpty { get { return (properties & SampleProperties.nonzero) == 0; } }


        public override string ToString()
        {
            return m_number.ToString();
        }

        /// <summary>
        /// The index is ignored, so every index maps to the single number, matching Length 1.
        /// </summary>
        public double this[int index]
        {
            get{ return number;}
            set{ number = value;}
        }
    }


    public class MultiSampler: ISampler
    {
        public double[] numbers;

        public SampleProperties properties { get; set; }

        public MultiSampler(ICompetence competence)
        {
            Competence = competence;
            // Marked in use from construction on, unlike SimpleSampler, which is marked only on
            // its first write.
            properties |= SampleProperties.inuse;
        }

        public int Length
        {
            get{return numbers.Length;}
            // Setting Length allocates a new zeroed array and discards the old values. numbers
            // stays null until Length or numbers is assigned.
            set{ numbers = new double[value];} 
        }

        /// <summary>
        /// Zeroes the values but leaves the flags unchanged.
        /// </summary>
        public void Reset()
        {
            for (int i = 0; i < numbers.Length; i++)
            {
                numbers[i] = 0;
            }
        }

        public ICompetence Competence { get; }

        public double this[int index]
        {
            get { return numbers[index]; }
            set { numbers[index] = value; }
        }
    }
}
