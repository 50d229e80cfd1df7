/*
 * Describes which period, alternative and thread something is bound to, a negative number on any
 * of the three meaning all of them. The extension methods test which of the three are set and
 * compare two competences either exactly or with negative values acting as wildcards. The Validate
 * overloads throw on a conflict and are compiled into calls only when the VALIDATION symbol is
 * defined.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Diagnostics;

namespace Evdavik.Sim
{
	public static class SCompetence
	{
		static public bool AlternativeSpecific(this ICompetence competence)
		{
			return competence.alternative >= 0;
		}

		static public bool PeriodSpecific(this ICompetence competence)
		{
			return competence.period >= 0;
		}

		static public bool ThreadSpecific(this ICompetence competence)
		{
			return competence.thread >= 0;
		}

		static public bool Unspecific(this ICompetence competence)
		{
			return competence.alternative < 0 && competence.period < 0 && competence.thread < 0;
		}

		static public bool FullSpecific(this ICompetence competence)
		{
			return competence.alternative >= 0 && competence.period >= 0 && competence.thread >= 0;
		}

		[Conditional("VALIDATION")]
		static public void Validate(this ICompetence first, ICompetence comp, object source)
		{
			// A dimension is checked only when both sides set it; for example periods 2 and -1
			// pass, while 2 and 3 throw.
			if (PeriodSpecific(first) == PeriodSpecific(comp) &&
				PeriodSpecific(first) && comp.period != first.period)	
				throw new InvalidOperationException("invalid period#" + "\r\n" + source);
			if (AlternativeSpecific(first) == AlternativeSpecific(comp) &&
				AlternativeSpecific(first) && comp.alternative != first.alternative)
				throw new InvalidOperationException("invalid alternative#" + "\n" + source);
			if (ThreadSpecific(first) == ThreadSpecific(comp) && 
				ThreadSpecific(first) && comp.thread != first.thread)
				throw new InvalidOperationException("invalid thread#" + "\n" + source);
		}

		[Conditional("VALIDATION")]
		static public void Validate(this ICompetence first, int period, int alternative, int thread, object source)
		{
			// Here only first decides whether a dimension is checked, so the passed values are
			// compared even when they are negative.
			if (first.period >= 0 && period != first.period)	
				throw new InvalidOperationException("invalid period" + "\r\n" + source);
			if (first.alternative >= 0 && alternative != first.alternative)
				throw new InvalidOperationException("invalid alternative" + "\r\n" + source);
			if (first.thread >= 0 && thread != first.thread) 
				throw new InvalidOperationException("invalid thread" + "\r\n" + source);
		}

		static bool ValidMatch(int v1, int v2)
		{
			return v1 < 0 || v2 < 0 || v1 == v2;
		}

		static public bool ExactMatch(this ICompetence c1, ICompetence c2)
		{
			return c1.alternative == c2.alternative &&
				c1.period == c2.period &&
				c1.thread == c2.thread;
		}

		/// <summary>
		/// Example: (period 2, alternative -1, thread 0) and (2, 3, 0) match here but not in
		/// ExactMatch, since alternative -1 matches 3.
		/// </summary>
		static public bool ValidMatch(this ICompetence c1, ICompetence c2)
		{
			return ValidMatch(c1.alternative, c2.alternative) &&
				ValidMatch(c1.period, c2.period) &&
				ValidMatch(c1.thread, c2.thread);
		}
	}

	[DebuggerDisplay("T:P:A={thread}:{period}:{alternative}")]
	public class Competence : ICompetence, IEquatable<Competence>, IEqualityComparer<Competence>
	{
		public int thread { get; set; }
		public int period { get; set; }
		public int alternative { get; set; }
		public int Thread { get => thread; set => thread = value; }
		public int Period => period;
		public int Alternative { get => alternative; set => alternative = value; }

		/// <summary>
		/// All three dimensions start at -1, so the default instance is the unspecific one returned
		/// by Any.
		/// </summary>
		public Competence()
		{
			this.period = -1;
			this.thread = -1;
			this.alternative = -1;
		}
		public Competence(int period, int alternative, int thread)
		{
			this.period = period;
			this.alternative = alternative;
			this.thread = thread;
		}
		public Competence(ICompetence competence)
		{
			this.period = competence.period;
			this.alternative = competence.alternative;
			this.thread = competence.thread;
		}
		public Competence(int period, int alternative)
			: this(period, alternative, -1)
		{
		}

		static readonly Competence m_any = new Competence();
		public static ICompetence Any { get { return m_any; } }

		/// <summary>
		/// The shared Any instance doubles as the equality comparer, which calls Equals(Competence)
		/// and GetHashCode on the items.
		/// </summary>
		public static IEqualityComparer<Competence> Comparer { get { return m_any; } }

		public bool Equals(Competence other)
		{
			return this.alternative == other.alternative &&
				this.thread == other.thread &&
				this.period == other.period;

		}

		public bool Equals(ICompetence other)
		{
			return this.alternative == other.alternative &&
				this.thread == other.thread &&
				this.period == other.period;
		}

		public override string ToString()
		{
			return string.Format("Period={0}, Alt={1}, Thread={2}",
				this.period < 0 ? "all" : this.period.ToString(),
				this.alternative < 0 ? "all" : this.alternative.ToString(),
				this.thread < 0 ? "all" : this.thread.ToString());
		}
		public Competence Clone()
		{
			// All state is int, so the shallow copy is fully independent.
			return (Competence) this.MemberwiseClone();
		}

		#region IEqualityComparer<Competence> Members

		public bool Equals(Competence x, Competence y)
		{
			return x.Equals(y);
		}

		public int GetHashCode(Competence obj)
		{
			return obj.GetHashCode();
		}
		public override int GetHashCode()
		{
			// Period fills the low bits, while alternative and thread are masked to 8 bits and
			// shifted; for example period 3, alternative 1, thread 2 gives 3 + 256 + 131072 =
			// 131331.
			return this.period |
				(this.alternative & 0xFF) << 8 |
				(this.thread & 0xFF) << 16;
		}

		#endregion
	}
}
