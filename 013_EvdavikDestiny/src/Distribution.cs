using System;
using System.Runtime.CompilerServices;

namespace Evdavik.Destiny
{
	/// <summary>
	/// Specifies the base class for all statistical distributions of random variables.
	/// </summary>
	/// 
	public abstract class Distribution
	{
        #region private fields
        
        private Generator generator;
        #endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="Distribution"/> class.
		/// </summary>
		/// 
		protected Distribution() : this(new StandardGenerator()) 
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Distribution"/> class.
		/// </summary>
		///
		/// <param name="generator">Generator for sample generation.</param>
		/// 
		protected Distribution( Generator generator )
		{
			// Only the constructor rejects null. The protected Generator setter makes no check.
			if ( generator == null )
			{
                string message = string.Format( null, Evdavik.Destiny.ExceptionMessages.ArgumentNull, "generator" );
				throw new ArgumentNullException( "generator", message );
			}
            this.generator = generator;
		}
		#endregion

        #region Public properties

        public abstract double Minimum { get; }
        public abstract double Maximum { get; }
        public abstract double Mean { get; }
        public abstract double Median { get; }
        public abstract double Variance { get; }
        public abstract double[] Mode { get; }
        

        #endregion

        #region protected overridables
        /// <summary>
        /// Derived classes produce one sample per call from Generator.
        /// </summary>
        public abstract double NextDouble();

        protected Generator Generator
        {
            get { return this.generator; }
            set { this.generator = value; }
        }

        /// <summary>
        /// CanReset and Reset both forward to the current generator, so replacing Generator changes
        /// what they report.
        /// </summary>
        public bool CanReset { get { return this.generator.CanReset; } }
        #endregion

        #region Public Overridables

		/// <summary>
		/// Resets the underlying generator.
		/// </summary>
		/// 
		public virtual bool Reset()
		{
			return this.generator.Reset();
		}
		#endregion

	}
}
