/*
 * Turns the Z series into X by clamping or copying it. The abstract base adds X as a yearly double
 * parameter starting at period -1 and registers a per-period random slot for X; the derived
 * classes apply a lower bound, an upper bound, both, or no bound. Each rule is coded twice and
 * both copies hold the same rule. Obey, which DrawSampleX calls, reads and writes through the
 * RFProcessArg by variable name. The LocalParam subclass returned by PrivateAllocation reads and
 * writes through dispenser indices cached at construction. Initialize also sets an HTML formula,
 * and CreateFormula declares a coded formula with $min/$max placeholders.
 */
using System;
using System.Linq;

using static Evdavik.Central;
using Evdavik.Services;

namespace Evdavik.TimeSeries
{
	using Destiny;
    // using Coder;

    public abstract class RFLimits : RFZProcess
	{
		#region Constants
		protected const string SourceVariable = "Z";
		protected const string TargetVariable = "X";
		/// <summary>
		/// Shared by every instance and every subclass. The constructor takes the output first, so
		/// X is the output and Z the input.
		/// </summary>
		private static TargetInterface m_intf = new TargetInterface("X", "Z");
		#endregion

		/// <summary>
		/// DrawSampleX calls this. Each subclass writes X for the sample from the Z value of the
		/// same sample.
		/// </summary>
		public abstract void Obey(RFProcessArg arg, IDispensation sample);

		public override void Initialize()
		{
			// Subclasses call base.Initialize first, so X is already in Parameters before they set
			// Formula.Html.
			RFParameter target = new RFParameter
            {
                name = TargetVariable, 
                labelhtml = Sequences.Index("X", "t"),
                paramtype = ParamType.Double,
                periodicity = ParamPeriodicity.Yearly,
                StartPeriod = -1,
                EditablePeriods = editable.negative
            };

			Parameters.Add(target);
		}


		public override TargetInterface Interface
		{
			get { return m_intf; }
		}


		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			Obey(arg, sample);
		}

		public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
		{
			// Stores the returned dispenser index under "X". LocalParam reads this entry back when
			// it is built.
			arg.RandomIndex["X"] = ri.Register("X", new ProcessSample(arg, this, AllocationType.PerPeriod), Evdavik.Destiny.Destiny.Drawing.PerPeriod);
		}


		#region inner classes
		protected internal abstract class LocalParam : ProcessLocalParam
		{
			protected readonly Int<Dispenser> Source;
			protected readonly Int<Dispenser> Target;

			/// <summary>
			/// Looks up both indices once, so DrawSample needs no dictionary lookup per draw. The
			/// "Z" entry is registered by the process that produces Z, not by this class.
			/// </summary>
			public LocalParam(RFProcessArg arg)
			{
				Target = arg.RandomIndex["X"];
				Source = arg.RandomIndex["Z"];
			}
		}
		#endregion
	}

	public class RFLimitsMin : RFLimits
	{
		private readonly double m_min;

		public RFLimitsMin(double min)
		{
			label = "Min";
			m_min = min;
		}

		public override void Initialize()
		{
			base.Initialize();
			// A lower bound is shown as the Max of Z_t and m_min, with the bound in italics. m_min
			// is formatted with double's default ToString.
			Formula.Html = Sequences.VarTEq(TargetVariable) + "Max(" + Sequences.Index(SourceVariable, "t") + ";<i>" + m_min + "</i>)";
		}

		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return new MinLocalParam(arg, m_min);
		}

        public override void Obey(RFProcessArg arg, IDispensation sample)
        {
            double z = arg[sample, SourceVariable];
                // With m_min 0, z = -2.5 gives 0 and z = 3 gives 3. A z equal to m_min passes
                // unchanged. A NaN z fails the comparison and is copied as NaN.
                arg[sample, TargetVariable]= (z < m_min) ? m_min : z;
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            // $min stays a literal placeholder in the declared text. The interpolation inserts
            // only the variable names, not the numeric bound.
            fc.Declare($"@{TargetVariable}= Max(@{SourceVariable}; $min)");
        }

       public override string ToString()
        {
            // The text names the effect (Max with the bound), while label is "Min".
            return $"Max({SourceVariable}, {m_min})";
        }

		protected class MinLocalParam : LocalParam
		{
			protected double min;

			public MinLocalParam(RFProcessArg arg, double min)
				: base( arg)
			{
				this.min = min;
			}

			public override void DrawSample(IDispensation disp)
			{
				double z = disp[Source];
				// Same clamp as Obey, read and written through the cached dispenser indices.
				disp[Target] = (z < min) ? min : z;
			}
		}
	}

	public class RFLimitsMax : RFLimits
	{
		private readonly double m_max;

		public RFLimitsMax(double max)
		{
			label = "Max";
			m_max = max;
		}

		public override void Initialize()
		{
			base.Initialize();
			Formula.Html = Sequences.VarTEq(TargetVariable) + "Min(" + Sequences.Index(SourceVariable, "t") + ";<i>" + m_max + "</i>)";
		}

		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return new MaxLocalParam(arg, m_max);
		}

        public override void Obey(RFProcessArg arg, IDispensation sample)
        {
            double z = arg[sample, SourceVariable];
                // With m_max 10, z = 12 gives 10 and z = 7 gives 7.
                arg[sample, TargetVariable] = (z > m_max) ? m_max : z;
        }

        public override void CreateFormula(FormulaCoder fc)
		{
			fc.Declare($"@{TargetVariable}= Min(@{SourceVariable}; $max)");
		}

		public override string ToString()
		{
			return $"Min({SourceVariable}, {m_max})";
		}

		/// <summary>
		/// Declared internal rather than protected so that RFLimitsMinMax, which does not derive
		/// from RFLimitsMax, can subclass it.
		/// </summary>
		internal class MaxLocalParam : LocalParam
		{
			protected double max;

			public MaxLocalParam(RFProcessArg arg, double max)
				: base ( arg)
			{
				this.max = max;
			}

			public override void DrawSample(IDispensation disp)
			{
				double z = disp[Source];
				disp[Target] = (z > max) ? max : z;
			}
		}
	}

	public class RFLimitsMinMax : RFLimits
	{
		private readonly double m_max;
		private readonly double m_min;

		public RFLimitsMinMax(double min, double max)
		{
			label = "MinMax";
			m_max = max;
			m_min = min;
		}

		public override void Initialize()
		{
			base.Initialize();
			Formula.Html = Sequences.VarTEq(TargetVariable) + "Max(" + m_min + "; Min(" + Sequences.Index(SourceVariable, "t") + ";<i>" + m_max + "</i>))";
		}

		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			// The arguments go in the order (max, min) to match MinMaxLocalParam's constructor,
			// not this class's (min, max).
			return new MinMaxLocalParam(arg, m_max, m_min);
		}

		public override void Obey(RFProcessArg arg, IDispensation sample)
        {
            double z = arg[sample, SourceVariable];
                // The upper bound is checked first. With min 0 and max 10, z = 12 gives 10, z = -1
                // gives 0 and z = 5 gives 5.
                arg[sample, TargetVariable] = (z > m_max) ? m_max : (z < m_min) ? m_min : z;
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare($"@{TargetVariable}= Min(Max(@{SourceVariable}; $min);$max)");
        }

		public override string ToString()
		{
			return $"Max({m_min}, Min({SourceVariable}, {m_max}))";
		}

		/// <summary>
		/// Reuses max and the Source/Target indices from MaxLocalParam and adds only min.
		/// </summary>
		internal class MinMaxLocalParam : RFLimitsMax.MaxLocalParam
		{
			protected double min;

			public MinMaxLocalParam(RFProcessArg arg, double max, double min)
				: base (arg, max)
			{
				this.min = min;
			}

			public override void DrawSample(IDispensation disp)
			{
				double z = disp[Source];
				// Same check order as Obey: max first, then min.
				disp[Target] = (z > max) ? max : (z < min) ? min : z;
			}
		}
	}


	/// <summary>
	/// Copies Z into X unchanged. DrawSampleX is overridden to copy directly instead of going
	/// through Obey.
	/// </summary>
	public class RFLimitUnlimited : RFLimits
	{
		public override void Initialize()
		{
			base.Initialize();
			// label and ID are set here, after base.Initialize, not in a constructor. The label
			// text comes from the translator.
			label = Central.Instance.Translator()["RF.Direct"];
			ID = "NoLimit";
			Formula.Html = Sequences.VarTEq(TargetVariable) + Sequences.Index(SourceVariable, "t");
		}

		public override void InitializeSample(RFProcessArg arg, IDispensation sample)
		{
			base.InitializeSample(arg, sample);
			// Fills X from Z for each period before 0. For example, NegPeriods 3 copies t = -3, -2
			// and -1. Period 0 onward is left to the drawing code.
			for (int t = - sample.NegPeriods; t < 0; t++)
			{
				sample[t, arg.RandomIndex["X"]] = sample[t, arg.RandomIndex["Z"]];
			}
		}



		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return new DLocalParam(arg );
		}

        public override void Obey(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, TargetVariable] = arg[sample, SourceVariable];
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, TargetVariable] =  arg[sample, SourceVariable];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare($"@{TargetVariable}=@{SourceVariable}");
        }

		protected class DLocalParam : LocalParam
		{
			public DLocalParam(RFProcessArg arg) : base( arg)
			{
			}

			public override void DrawSample(IDispensation disp)
			{
				disp[this.Target] = disp[this.Source];
			}
		}
	}
}
