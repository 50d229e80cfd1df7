/*
 * Models a scope given by period, alternative and thread, where a negative value means all of that
 * dimension. The SCompetence extensions test which dimensions are fixed, compare scopes exactly or
 * with negatives as wildcards, and check consistency in Validate methods that the compiler keeps
 * only when VALIDATION is defined. Competence is the mutable implementation; its default instance
 * is shared as both Any and Comparer.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Sim
{
	public static class SCompetence
	{

		public static Boolean AlternativeSpecific(this ICompetence competence) {
			return competence.Alternative >=0;
			}
		public static Boolean PeriodSpecific(this ICompetence competence) {
			return competence.Period >= 0;
			}
		public static Boolean ThreadSpecific(this ICompetence competence) {
			return competence.Thread >= 0;
			}
		public static Boolean Unspecific(this ICompetence competence) {
			return competence.Alternative < 0 & competence.Period < 0 & competence.Thread < 0;
			}
		public static Boolean FullSpecific(this ICompetence competence) {
			return competence.Alternative >= 0 & competence.Period >= 0 & competence.Thread >= 0;
			}
		[Conditional("VALIDATION")]
		public static void Validate(this ICompetence first, ICompetence comp, Object source) {
			// Throws only when both sides fix the period and disagree, so an unspecific side is
			// accepted; alternative and thread follow the same rule.
			if (first.PeriodSpecific() == comp.PeriodSpecific() & first.PeriodSpecific()) {
				if (comp.Period != first.Period)
					throw new InvalidOperationException("invalid period#\r\n" + source);
				}
			if (first.AlternativeSpecific() == comp.AlternativeSpecific() & first.AlternativeSpecific()) {
				if (comp.Alternative != first.Alternative)
					throw new InvalidOperationException("invalid alternative#\n" + source);
				}
			if (first.ThreadSpecific() == comp.ThreadSpecific() & first.ThreadSpecific()) {
				if (comp.Thread != first.Thread)
					throw new InvalidOperationException("invalid thread#\n" + source);
				}
			}
		[Conditional("VALIDATION")]
		public static void Validate(this ICompetence first, Int32 period, Int32 alternative, Int32 thread, Object source) {
			// Only dimensions that first fixes are checked against the given numbers.
			if (first.Period >= 0) {
				if (period != first.Period)
					throw new InvalidOperationException("invalid period\r\n" + source);
				}
			if (first.Alternative >= 0) {
				if (alternative != first.Alternative)
					throw new InvalidOperationException("invalid alternative\r\n" + source);
				}
			if (first.Thread >= 0) {
				if (thread != first.Thread)
					throw new InvalidOperationException("invalid thread\r\n" + source);
				}
			}

		private static Boolean ValidMatch(Int32 v1, Int32 v2) {
			// A negative on either side acts as a wildcard: (P 2, A -1, T 0) matches (P 2, A 3, T
			// -1), but (P 1, A 3, T -1) does not, because the periods differ.
			return v1 < 0 || v2 < 0 || v1 == v2;
			}

		public static Boolean ExactMatch(this ICompetence c1, ICompetence c2) {
			// Compares raw values, so -1 only equals -1 and never matches a fixed number.
			return c1.Alternative==c2.Alternative & c1.Period==c2.Period & c1.Thread==c2.Thread;
			}

		public static Boolean ValidMatch(this ICompetence c1, ICompetence c2) {
			return ValidMatch(c1.Alternative, c2.Alternative)
			       && ValidMatch(c1.Period, c2.Period)
			       && ValidMatch(c1.Thread, c2.Thread);
			}
		}

    [DebuggerDisplay("T:P:A={Thread}:{Period}:{Alternative}")]
	public class Competence : ICompetence, IEquatable<Competence>, IEqualityComparer<Competence> {
		/// <summary>
		/// All three values are -1; Any and Comparer both return this same object.
		/// </summary>
		private static readonly Competence m_any = new Competence();

		/// <summary>
		/// Initializes a new instance of the <see cref="Competence"/> class.
		/// </summary>
		public Competence() {
            Period = -1;
            Thread = -1;
            Alternative = -1;
			}

        /// <summary>
        /// Initializes a new instance of the <see cref="Competence" /> class.
        /// </summary>
        public Competence(Int32 period, Int32 alternative, Int32 thread) {
			Period = period;
			Alternative = alternative;
			Thread = thread;
			}

        /// <summary>
        /// Initializes a new instance of the <see cref="Competence" /> class.
        /// </summary>
        public Competence(ICompetence competence) {
			Period = competence.Period;
			Alternative = competence.Alternative;
			Thread = competence.Thread;
			}

        /// <summary>
        /// Initializes a new instance of the <see cref="Competence" /> class.
        /// </summary>
        public Competence(Int32 period, Int32 alternative)
			: this(period, alternative, -1) {
			}

        /// <summary>
        /// Gets the any.
        /// </summary>
        /// <value> The any. </value>
        public static ICompetence Any {
			get { return m_any; }
			}

        /// <summary>
        /// Gets the thread.
        /// </summary>
        /// <value> The thread. </value>
        public Int32 Thread { get; set; }

        /// <summary>
        /// Gets the period.
        /// </summary>
        /// <value> The period. </value>
        public Int32 Period { get; set; }

        /// <summary>
        /// Gets the alternative.
        /// </summary>
        /// <value> The alternative. </value>
        public Int32 Alternative { get; set; }

        #region IEqualityComparer Member

        public static IEqualityComparer<Competence> Comparer {
			get { return m_any; }
			}

		#endregion

		#region IEquatable<Competence> Members

		public Boolean Equals(Competence other) {
			// Compares field by field; object.Equals is not overridden here, so only calls typed
			// with Competence or ICompetence reach this.
			return Alternative==other.Alternative && Thread==other.Thread && Period==other.Period;
			}

		#endregion

		#region ICompetence Member

		public Boolean Equals(ICompetence other) {
		    return Alternative == other.Alternative && Thread == other.Thread && Period == other.Period;
			}

		#endregion

		public override String ToString() {
			return String.Format("Period={0}, Alt={1}, Thread={2}", Period < 0 ? "all" : Period.ToString(),
			                     Alternative < 0 ? "all" : Alternative.ToString(), Thread < 0 ? "all" : Thread.ToString());
			}

		public Competence Clone() {
			// A shallow copy suffices because the whole state is three Int32 values.
			return (Competence) this.MemberwiseClone();
			}

        #region IEqualityComparer<Competence> Members

        public Boolean Equals(Competence x, Competence y) {
			return x.Equals(y);
			}

        public Int32 GetHashCode(Competence obj) {
			// Delegates to the instance hash, so competences with equal values hash equally.
			return obj.GetHashCode();
			}
			
		#endregion

		public override Int32 GetHashCode() {
			// Packs Period into the low bits, with the low 8 bits of Alternative and Thread above
			// it. Period 3, Alternative 1, Thread 2 gives 3 | 0x100 | 0x20000 = 0x20103.
			// Alternatives or threads differing by a multiple of 256 can share a hash, and
			// equality still separates them.
			return this.Period | ((this.Alternative & 0xff) << 8) | ((this.Thread & 0xff) << 16);
			}
		}
}
