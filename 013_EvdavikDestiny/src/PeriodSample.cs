/*
 * Holds one period's samplers, one per dispenser index, and exposes them as numbers through IPoll
 * or as samplers through ISample. Numeric reads and writes cast the sampler to IDoubleSampler, so
 * every slot read or written that way must hold one.
 */
using System;
using Evdavik.Sim;
using System.Linq;

namespace Evdavik.Destiny
{
    /// <summary>
    /// 
    /// Samples in denen das Ergebnis von Zufallsgenerierung
    /// aller Parameter des Maklers in einer Periode abgelegt
    /// wird
    /// 
    /// </summary>
    public sealed class PeriodSample : IPoll, ISample
    {
        #region public readonly

        /// <summary>
        /// A slot's position is the Index of its Int&lt;Dispenser&gt;. The caller's array is kept
        /// by reference, not copied.
        /// </summary>
        public readonly ISampler[] RandomSample;

        #endregion

        public PeriodSample(ISampler[] RandomSample)
        {
            this.RandomSample = RandomSample;
        }

        #region IPoll Members



        public double this[Int<Dispenser> Index]
        {
            get
            {
                return ((IDoubleSampler)RandomSample[Index.Index]).number;
            }
            // The write goes through the sampler's number setter, which for SimpleSampler also
            // updates its inuse and nonzero flags.
            set
            {
                ((IDoubleSampler)RandomSample[Index.Index]).number = value;
            }
        }

        double IPoll.this[Int<Dispenser> index]
        {
            get 
            {
                return ((IDoubleSampler)RandomSample[index.Index]).number;  
            }
        }

        ISampler ISample.this[Int<Dispenser> index]
        {
            get { return RandomSample[index.Index]; }
        }

        /// <summary>
        /// The period sample acts as its own ISample.
        /// </summary>
        ISample IPoll.RandomSample { get { return this; } }

        int ISample.Count
        {
            get { return RandomSample.Length; }
        }

        #endregion

        /// <summary>
        /// Joins the text of each sampler with "; ".
        /// </summary>
        public override string ToString()
        {
            return string.Join("; ", this.RandomSample.Select(s=>s.ToString()).ToArray());
        }
    }
}
