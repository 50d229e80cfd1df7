/*
 * Supplies one fixed value for every year: the indexer and value() return the constructor's
 * constant, and both GrowthRate overloads return 1.0 whatever the year.
 */
namespace Evdavik.TimeSeries
{
	public class ConstFaktor : IRisikofaktor, IRisikofaktorYear
	{
		private readonly double m_constvalue;

		public ConstFaktor(double constvalue )
		{
			m_constvalue = constvalue;
		}

		#region IRFaktor Members

		public double this[int year]
		{
			get { return m_constvalue; }
		}

		public double GrowthRate(int year)
		{
			return 1.0;
		}

		public double value()
		{
			return m_constvalue;
		}

		public double GrowthRate()
		{
			return 1.0;
		}

		#endregion
	}
}
