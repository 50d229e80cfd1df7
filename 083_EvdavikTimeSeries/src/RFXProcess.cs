/*
 * Base class for processes that produce R from Y. Initialize adds a yearly double parameter R, and
 * InitializeRandom registers a per-period slot for R.
 */
using System;
using System.Linq;

namespace Evdavik.TimeSeries
{
	using Destiny;

	public abstract class RFXProcess : RFZProcess
	{
		public const string TargetVariable = "R";
		public const string SourceVariable = "Y";

		public override TargetInterface Interface
		{
			get { return m_intf; }
		}

		private static TargetInterface m_intf = new TargetInterface("R", "Y");

		public override void Initialize()
		{
			RFParameter target = new RFParameter();
			target.name = "R";
			target.labelhtml = Sequences.Index("R", "t");
			target.paramtype = ParamType.Double;
			target.periodicity = ParamPeriodicity.Yearly;
			Parameters.Add(target);
		}

		public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
		{
			// Calls the base first, so its registrations come before R's.
			base.InitializeRandom (arg, ri);
			arg.RandomIndex["R"] = ri.Register("R", new ProcessSample(arg, this, AllocationType.PerPeriod), Evdavik.Destiny.Destiny.Drawing.PerPeriod);
		}
	}
}
