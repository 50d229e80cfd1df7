/*
 * Holds a calendar span as separate years, months and days. The months setter reduces its value
 * modulo 12 and carries whole years into years. Spans are built from parts or from the inclusive
 * difference of two dates. Add, Subtract and the comparison never turn days into months, and
 * Increase applies a span to a date.
 */
using System;
using System.Xml.Serialization;

namespace norlebex.Divers {
	public struct DaySpan {
		public DaySpan(int years, int months, int days) {
			// A struct constructor must assign the whole value before it can use property setters,
			// so the fields are zeroed first.
			this = new DaySpan();
			this.years = years;
			// This goes through the months setter, so (1, 14, 0) becomes 2 years and 2 months.
			this.months = months;
			this.days = days;
		}
	
		public DaySpan(string kalender,DateTime begin, DateTime ende){
			this = new DaySpan();
			
			// The end date counts as included: 2020-01-31 to 2020-02-28 becomes 2020-02-29, which
			// gives 1 month and -2 days, then 0 months and 28 days after the borrow.
			ende = ende.AddDays(1);
			
			years  = ende.Year  - begin.Year;
			months = ende.Month - begin.Month;
			days   = ende.Day   - begin.Day;
			
			if (days < 0){
				months--;
				// A borrowed month always counts as 30 days.
				days += 30;
			}
			
			if (months < 0){
				months += 12;
				years--;
			}
			
			// An end date before the begin date yields Empty rather than a negative span.
			if (IsNegative){
				this = Empty;
			}
		}

		public DaySpan(DaySpan span) {
			this = new DaySpan();
			years = span.years;
			months = span.months;
			days = span.days;
		}
		public override string ToString() {
	        return string.Format("{0} Years, {1} Months, {2} Days", this.years, this.months, this.days);
		}
		
		public int TotalMonths {
			get { return (years * 12) + months; }
		}

		/// <summary>
		/// Compares years, then months, then days; equal spans give true, and (1, 0, 0) beats (0,
		/// 11, 40) because days never carry.
		/// </summary>
		public bool IsLargerOrEqualThan(DaySpan d){
		    if (years <= d.years){
			    if (years == d.years){
		            if (months <= d.months){
				        if (months == d.months){
				            if (days < d.days){
					            return false;
				            }
			            }
			            else {
				            return false;
			            }
			        }
		        }
		        else {
			        return false;
				}
			}
			return true;
		}
	
		public DaySpan Add(int years, int months, int days) {
			DaySpan result 	= new DaySpan(this);

			result.years 	+= years;
			result.months	+= months;
			result.days 	+= days;
			
			result.years	+= result.months / 12;
			result.months	= result.months % 12;

			return result;
		}
		
		public DaySpan Add(DaySpan span) {
			DaySpan result 	= new DaySpan(this);
			
			result.years 	+= span.years;
			result.months 	+= span.months;
			result.days 	+= span.days;
			
			result.years	+= result.months / 12;
			result.months	= result.months % 12;
			return result;
		}
	
		public DaySpan Subtract(int years, int months, int days) {
			DaySpan result 	= new DaySpan(this);
			
			result.years 	-= years;
			result.months 	-= months;
			result.days 	-= days;
			
			// (2, 2, 0) minus (0, 5, 0) gives -3 months, then 1 year 9 months; days are not
			// borrowed, and when no years are left the months stay negative.
			while (result.months < 0 && result.years > 0){
				result.months += 12;
				result.years--;
			}
			return result;
		}
		
		public DaySpan Subtract(DaySpan span) {
			return Subtract( span.years, span.months, span.days);
		}

		///<summary>
		///Returns a <see cref="KalenderInterval"/> object which is equivalent to the DaySpan object
		///</summary>
		public KalenderInterval Absolute(string kalender,DateTime begin) 
		{
		    return new KalenderInterval(kalender, begin, this.years, this.months, this.days);
		}
		
		///<summary>
		///Adds an extra day.
		///</summary>
		public KalenderInterval Absolute1(string kalender,DateTime begin) 
		{ 
		    return new KalenderInterval(kalender, begin, this.years, this.months, this.days+1);
		}
		
		public DateTime Increase(DateTime day){
			// AddMonths clamps to the month's end, so 2021-01-30 plus 1 day and 1 month gives
			// 2021-01-31, then 2021-02-28.
			DateTime new_day = day.AddDays(this.days);
			new_day = new_day.AddMonths(this.months);
			return new_day.AddYears(this.years);
		}
		
		public bool IsEmpty {
		  get{return (this.years <= 0 & this.months <= 0 & this.days <= 0);}
	    }
		
		public bool IsNegative {
		  get{return (years < 0 | months < 0 | days < 0);}
	    }
		
		public static DaySpan Empty {
		  get{return m_empty;}
	    }
        private static readonly DaySpan m_empty = new DaySpan(0, 0, 0);
		
		private int m_years;
			[XmlAttribute] public int years {
					  get{return m_years;}
					  set{m_years = value;}
			}
		
        private int m_months;
			[XmlAttribute] public int months {
					  get{return m_months;}
					  // A later assignment to years replaces any carried years.
					  set{m_months = value % 12; m_years += value / 12;}
			}
			
		private int m_days;
			[XmlAttribute] public int days {
					  get{return m_days;}
					  set{m_days = value;}
			}
	}
}
