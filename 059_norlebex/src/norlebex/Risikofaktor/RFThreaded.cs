using Evdavik.Destiny;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
	/// <summary>The factor inventory of each simulation thread.</summary>
	public interface IThreadedFaktoreninventar
	{
		IFaktoreninventar this[int thread] { get; }
		int Threads { get; }
	}

	/// <summary>A factor in one simulation thread: its values are read from the thread's current sample.</summary>
	public class RFThreadedFaktor : IRisikofaktor
	{
		private readonly RFProcessArg m_arg;

		public RFThreadedFaktor(RFProcessArg arg) { m_arg = arg; }

		public IDispensation Dispensation { get; set; }

		public double this[int year] => m_arg.YearAbsolute(Dispensation, "X", year);

		public double GrowthRate(int year) => this[year] / this[year - 1];
	}

}
