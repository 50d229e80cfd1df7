/*
 * Base class for processes that produce Y from epsilon: it adds a yearly double parameter Y and
 * registers a per-period random slot for Y. TParam builds a permanent parameter T with default
 * 100. YProcessLocalParam gives subclasses cached Y and epsilon indices.
 */
using System;
using System.Linq;

namespace Evdavik.TimeSeries
{
	using Destiny;

	public abstract class RFYProcess : RFZProcess
	{
		private static TargetInterface m_intf = new TargetInterface("Y", "epsilon");

		public override void Initialize()
		{
			RFParameter target = new RFParameter();
			target.name = "Y";
			target.labelhtml = Sequences.Index("Y", "t");
			target.paramtype = ParamType.Double;
			target.periodicity = ParamPeriodicity.Yearly;
			Parameters.Add(target);
		}

		public override TargetInterface Interface
		{
			get { return m_intf; }
		}

		public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
		{
			base.InitializeRandom (arg, ri);
			arg.RandomIndex["Y"] = ri.Register("Y", new ProcessSample(arg, this, AllocationType.PerPeriod), Evdavik.Destiny.Destiny.Drawing.PerPeriod);
		}

		/// <summary>
		/// Builds a new object on each get, so callers can change it without affecting other
		/// callers.
		/// </summary>
		public static RFParameter TParam => new RFParameter() { name = "T", labelhtml = "T", paramtype = ParamType.Double, periodicity = ParamPeriodicity.Permanent, DefaultValue = 100 };

		protected abstract class YProcessLocalParam : ProcessLocalParam
		{
			protected readonly Int<Dispenser> Y;
			protected int YParam;
			protected readonly Int<Dispenser> epsilon;

			public YProcessLocalParam(RFProcessArg arg)
			{
				Y = arg.RandomIndex["Y"];
				epsilon = arg.RandomIndex["epsilon"];
			}
		}
	}
}
