/*
 * Defines the noise (epsilon) processes a risk factor can use, and the allocators that draw their
 * values. Each process class sets its label, ID, parameters and formula HTML in Initialize. In
 * InitializeRandom it registers dispensers through IRandomInitializer and stores the returned
 * indices in arg.RandomIndex, so later registrations can refer to them. The allocators keep those
 * indices. For each sample they read parameter values from the IDispensation and write the drawn
 * value into their own Index slot. The GARCH variants register sigma first, then epsilon, then
 * attach a SigmaGarchAllocator that rebuilds sigma from the previous period's epsilon and sigma.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Evdavik.Compiler;
using Evdavik.Destiny;
using Evdavik.Distribution;
using static Evdavik.Destiny.Destiny;
// using Evdavik.Equation;
using Evdavik.TimeSeries.Data;
using Evdavik.Basics;
using Evdavik.Services;

namespace Evdavik.TimeSeries
{
    /// <summary>
    /// Shared base of the epsilon processes: it supplies a default registration, the formula line
    /// and the interface, and subclasses override InitializeRandom to attach a real allocator.
    /// </summary>
    public abstract class RFEpsilon : RFProcess
    {
        /// <summary>Name of the noise variable every epsilon process draws.</summary>
        protected const string epsilon = "epsilon";

        /// <summary>
        /// Default registration with a null allocator, drawn per period; every subclass shown here
        /// replaces this with its own allocator.
        /// </summary>
        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            arg.RandomIndex[epsilon] = ri.Register(epsilon, null, Drawing.PerPeriod);
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            // Emits the epsilon variable, prefixed with "@", with an empty right-hand side.
            fc.Equation("@" + epsilon, string.Empty);
        }

        /// <summary>
        /// A single static interface instance shared by every subclass, because each one exposes
        /// the same epsilon target.
        /// </summary>
        static TargetInterface m_intf = new TargetInterface(epsilon, null);
        public override TargetInterface Interface => m_intf;
    }

    [EpsProcess("MetaNormal", "Meta-Normal")]
    public class RFMetaNormal : RFEpsilon
    {
        /// <summary>
        /// The sigma parameter is marked Cabinet so that InitializeRandom registers it as a
        /// dispenser rather than reading it as a fixed number.
        /// </summary>
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.MetaNormal"];
            ID = "MetaNormal";
            var p = Parameters.AddNamed("sigma", Sequences.Symbol("sigma"));
            Parameters["sigma"].paramtype = ParamType.Cabinet;
            Formula.Html = Sequences.Symbol(epsilon) + "=N(0," + p.labelhtml + ")";
        }

        /// <summary>
        /// The order matters: the cabinet sigma is registered first so that arg.RandomIndex holds
        /// its index when the allocator for epsilon is built.
        /// </summary>
        public override void  InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
 	        InitializeCabinetParam("sigma", arg, ri);
            arg.RandomIndex[epsilon] = ri.Register(epsilon, new MetaNormalAllocator(arg.RandomIndex["sigma"]), Drawing.PerPeriod);
        }

    }

    [EpsProcess("Normal Garch", "GARCH Normal")]
	public class RFNormalGarch : RFEpsilon
	{
        /// <summary>
        /// Adds sigma as a start value, shown with index 1; the formula joins the GARCH line and
        /// the normal epsilon line.
        /// </summary>
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.NormalGarch"];
            ID = "Normal Garch";
            Parameters.Add("sigma",Sequences.Index(Sequences.Symbol("sigma"),"1"));
            Formula.Html = Sequences.ToLine(Sequences.S123Garch(this)) + Sequences.ToLine(Sequences.EpsilonNormal(this, true));
        }

        /// <summary>
        /// Sigma and epsilon need each other's indices. Sigma is registered first with its constant
        /// start value, then epsilon reads sigma's index, and last the GARCH allocator, which needs
        /// epsilon's index, is added to the sigma dispenser with its own Drawing (1,
        /// FormRFProcess.T-1).
        /// </summary>
        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            arg.RandomIndex["sigma"] = ri.Register("sigma", new Constant(arg.param["sigma"]),new Drawing(DrawingType.PerPeriod,0), YearlyBufferProvider.Instance);
            arg.RandomIndex[epsilon] = ri.Register(epsilon, new MetaNormalAllocator(arg.RandomIndex["sigma"]), Drawing.PerPeriod);
            ri.AddRegister(arg.RandomIndex["sigma"], new SigmaGarchAllocator(arg.RandomIndex[epsilon], arg.param["s0"], arg.param["s1"], arg.param["s2"],arg.rfid),new Drawing(DrawingType.PerPeriod, 1,FormRFProcess.T-1));
        }
	}

    [EpsProcess("NormalPareto", "Normal Pareto")]
	public class RFNormalPareto : RFEpsilon
	{
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.NormalPareto"];
            ID = "NormalPareto";
            Formula.Html = Sequences.EpsilonNormalPareto(this);
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // All four parameters are fixed numbers from arg.param, so one distribution object is
            // built here and no parameter dispensers are registered; the location is fixed at 0.
            arg.RandomIndex[epsilon] = ri.Register(epsilon,
                new GenericAllocator(SchadensverteilungParetoNormal.Create(0, arg.param["sigma"], arg.param["potenz"], arg.param["grenze"])),
                Drawing.PerPeriod);
        }
	}

    [EpsProcess("MetaNormalPareto", "Meta Normal Pareto")]
    public class RFMetaNormalPareto : RFEpsilon
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.MetaNormalPareto"];
            ID = "MetaNormalPareto";
            Formula.Html = Sequences.EpsilonMetaNormalPareto(this);
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // mu is registered as a constant 0, and the other three come from the cabinet. All
            // four must be registered before the allocator is built, because it captures their
            // indices.
            InitializeConstantParam("mu", 0, arg, ri);
            InitializeCabinetParam("sigma", arg, ri);
            InitializeCabinetParam("potenz", arg, ri);
            InitializeCabinetParam("grenze", arg, ri);
           
            arg.RandomIndex[epsilon] = ri.Register(epsilon,
                new MetaNormalParetoAllocator(arg.RandomIndex["mu"], arg.RandomIndex["sigma"], arg.RandomIndex["potenz"], arg.RandomIndex["grenze"]),
                Drawing.PerPeriod);
        }
    }

    [EpsProcess("NormalParetoGarch", "NormalParetoGarch")]
    public class RFNormalParetoGarch : RFEpsilon
    {
        /// <summary>
        /// Same scheme as RFNormalGarch, but epsilon is drawn from the normal-Pareto allocator
        /// scaled by the current sigma.
        /// </summary>
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.NormalParetoGarch"];
            ID = "NormalParetoGarch";
            Parameters.Add("sigma", Sequences.Index(Sequences.Symbol("sigma"), "1"));
            Formula.Html = Sequences.ToLine(Sequences.S123Garch(this)) + Sequences.ToLine(Sequences.EpsilonNormalPareto(this, true,false));
        }

        /// <summary>
        /// Same order as RFNormalGarch: sigma first, epsilon next using sigma's index, then the
        /// GARCH allocator on sigma using epsilon's index, here with Drawing (1, FormRFProcess.T).
        /// </summary>
        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            arg.RandomIndex["sigma"] = ri.Register("sigma", new Constant(arg.param["sigma"]), new Drawing(DrawingType.PerPeriod, 0), YearlyBufferProvider.Instance);
            arg.RandomIndex[epsilon] = ri.Register(epsilon, new SchadensverteilungNormalParetoSigma(arg.RandomIndex["sigma"],   arg.param["potenz"], arg.param["grenze"]),
                Drawing.PerPeriod);
            ri.AddRegister(arg.RandomIndex["sigma"], new SigmaGarchAllocator(arg.RandomIndex[epsilon], arg.param["s0"], arg.param["s1"], arg.param["s2"], arg.rfid), new Drawing(DrawingType.PerPeriod, 1, FormRFProcess.T));
        }
    }

    /// <summary>
    /// Draws a normal value whose scale is another dispenser's current value: the result is a
    /// standard normal draw times sigma.
    /// </summary>
    public class MetaNormalAllocator : IAllocator
    {
		protected readonly Int<Dispenser> m_SigmaIndex;
        protected readonly StandardNormalDistribution m_normal;

        /// <summary>
        /// Stays Invalid until the caller assigns the dispenser slot; DrawSample and ModifySample
        /// write to this slot.
        /// </summary>
        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;
        
		public MetaNormalAllocator(Int<Dispenser> SigmaIndex) { m_normal = new StandardNormalDistribution(); m_SigmaIndex = SigmaIndex; }

		/// <summary>
		/// Example: a standard normal draw of 1.5 with sigma 0.2 stores 0.3.
		/// </summary>
		public void DrawSample(IDispensation sample) { sample[Index] = m_normal.Draw() * sample[m_SigmaIndex]; }
        /// <summary>
        /// Scales an input sample that is already in the current poll in place, instead of drawing
        /// a new one; the sample must be an IDoubleSampler.
        /// </summary>
        public void ModifySample(IDispensation sample) { ( sample.CurrentPoll.RandomSample[Index] as IDoubleSampler).number *= sample[m_SigmaIndex]; }
        /// <summary>
        /// Checks flags in a fixed order. A request that includes UniformDistribution is always
        /// refused, even if normal flags are also set; otherwise NormalDistribution wins over
        /// ModifyInputNormalDistribution.
        /// </summary>
        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            if (type.HasFlag(AllocationType.UniformDistribution)) throw new NotSupportedException();
            else if (type.HasFlag(AllocationType.NormalDistribution)) return new AllocationSkill(AllocationType.NormalDistribution, DrawSample);
            else if (type.HasFlag(AllocationType.ModifyInputNormalDistribution)) return new AllocationSkill(AllocationType.ModifyInputNormalDistribution, ModifySample);
            throw new InvalidOperationException();
        }
        /// <summary>
        /// The capability flags advertised to the composer, which match the branches
        /// GetAllocationSkill accepts.
        /// </summary>
        public AllocationType AllocationType => 
            AllocationType.Provider |
            AllocationType.NormalInput |
            AllocationType.ModifyInputNormalDistribution |
            AllocationType.NormalDistribution;
	}

    /// <summary>
    /// Normal-Pareto epsilon whose sigma is read from another dispenser on each sample, while
    /// potenz and grenze stay fixed.
    /// </summary>
    public class SchadensverteilungNormalParetoSigma : IAllocator
    {
        protected readonly Int<Dispenser> m_SigmaIndex;
        protected readonly SchadensverteilungParetoNormal m_normal;
        private readonly double m_potenz;

        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;

        /// <summary>
        /// The distribution is built with location 0 and scale 1; the actual sigma is passed on
        /// every GenerateSchaden call.
        /// </summary>
        public SchadensverteilungNormalParetoSigma(Int<Dispenser> SigmaIndex, double potenz, double grenze) { m_normal = new SchadensverteilungParetoNormal(0, 1, potenz, grenze); m_SigmaIndex = SigmaIndex;m_potenz=potenz; }

        public void DrawSample(IDispensation sample) {
            sample[Index] = m_normal.GenerateSchaden(sample[m_SigmaIndex],m_potenz); 
        }
        public void ModifySample(IDispensation sample) {
            var input = ( sample.CurrentPoll.RandomSample[Index] as IDoubleSampler);
            input.number = m_normal.GenerateSchaden(input.number,sample[m_SigmaIndex],m_potenz); 
        }
        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            // Unlike MetaNormalAllocator, NormalDistribution is checked first, so a request
            // carrying both normal and uniform flags gets DrawSample.
            if ((type & AllocationType.NormalDistribution)>0) return new AllocationSkill(AllocationType.NormalDistribution, DrawSample);
            else if ((type & AllocationType.UniformDistribution)>0) throw new NotSupportedException();
            else if ((type & AllocationType.ModifyInputNormalDistribution)>0) return new AllocationSkill(AllocationType.ModifyInputNormalDistribution, ModifySample);
            throw new NotSupportedException();
        }
        public AllocationType AllocationType =>
            AllocationType.Provider |
            AllocationType.NormalInput |
            AllocationType.ModifyInputNormalDistribution |
            AllocationType.NormalDistribution;
    }

    /// <summary>
    /// Variant with a fixed sigma and potenz read from a dispenser on each sample; grenze is fixed
    /// at construction.
    /// </summary>
    public class SchadensverteilungNormalParetoPotenz : IAllocator
    {
        protected readonly double m_Sigma;
        protected readonly SchadensverteilungParetoNormal m_normal;
        private readonly Int<Dispenser> m_PotenzIndex;

        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;

        /// <summary>
        /// Potenz is passed as 0 to the distribution because the real value is supplied per sample.
        /// </summary>
        public SchadensverteilungNormalParetoPotenz(double Sigma, Int<Dispenser> PotenzIndex, double grenze) { m_normal = new SchadensverteilungParetoNormal(0, Sigma, 0, grenze); m_Sigma = Sigma; m_PotenzIndex = PotenzIndex; }

        public void DrawSample(IDispensation sample) { sample[Index] = m_normal.GenerateSchaden(m_Sigma, sample[m_PotenzIndex]); }
        public void ModifySample(IDispensation sample)
        {
            var input = (sample.CurrentPoll.RandomSample[Index] as IDoubleSampler);
            input.number = m_normal.GenerateSchaden(input.number, m_Sigma, sample[m_PotenzIndex]);
        }
        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            if ((type & AllocationType.NormalDistribution) > 0) return new AllocationSkill(AllocationType.NormalDistribution, DrawSample);
            else if ((type & AllocationType.UniformDistribution) == 0) throw new NotSupportedException();
            else if ((type & AllocationType.ModifyInputNormalDistribution) > 0) return new AllocationSkill(AllocationType.ModifyInputUniformDistribution, ModifySample);
            throw new NotSupportedException();
        }
        public AllocationType AllocationType =>
            AllocationType.Provider |
            AllocationType.ModifyInputNormalDistribution |
            AllocationType.UniformDistribution |
            AllocationType.NormalDistribution;
    }

    /// <summary>
    /// Variant where both sigma and potenz come from dispensers on each sample; only grenze is
    /// fixed.
    /// </summary>
    public class SchadensverteilungNormalParetoSigmaPotenz : IAllocator
    {
        protected readonly Int<Dispenser> m_SigmaIndex;
        protected readonly SchadensverteilungParetoNormal m_normal;
        private readonly Int<Dispenser> m_PotenzIndex;

        public Int<Dispenser> Index { get; set; }
        public SchadensverteilungNormalParetoSigmaPotenz(Int<Dispenser> SigmaIndex, Int<Dispenser> PotenzIndex, double grenze)
        { m_normal = new SchadensverteilungParetoNormal(0, 1, 0, grenze); m_SigmaIndex = SigmaIndex; m_PotenzIndex = PotenzIndex; }

        public void DrawSample(IDispensation sample) { sample[Index] = m_normal.GenerateSchaden(sample[m_SigmaIndex], sample[m_PotenzIndex]); }
        public void ModifySample(IDispensation sample)
        {
            var input = (sample.CurrentPoll.RandomSample[Index] as IDoubleSampler);
            input.number = m_normal.GenerateSchaden(input.number, sample[m_SigmaIndex], sample[m_PotenzIndex]);
        }
        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            // Modifying an input is accepted only for normally distributed input without the
            // uniform flag, and it reports ProviderModifyNormal.
            if ((type & AllocationType.NormalDistribution) > 0) return new AllocationSkill(AllocationType.NormalDistribution, DrawSample);
            else if ((type & AllocationType.ModifyInputNormalDistribution) > 0)
            {
                if ((type & AllocationType.UniformDistribution) > 0) throw new NotSupportedException("gleichverteilter Input nicht unterstützt");
                if ((type & AllocationType.NormalInput) == 0) throw new NotSupportedException("nur normalverteilter Input unterstützt");
                return new AllocationSkill(AllocationType.ProviderModifyNormal, ModifySample);
            }
            throw new InvalidOperationException();
        }
        public AllocationType AllocationType =>
            AllocationType.Provider |
            AllocationType.NormalInput |
            AllocationType.ModifyInputNormalDistribution |
            AllocationType.NormalDistribution;
    }

    /// <summary>
    /// Draws from MetaParetoNormalDistribution with mu, sigma and grenze taken from dispensers on
    /// each sample; a uniform draw supplies the random input.
    /// </summary>
    public class MetaNormalParetoAllocator : IAllocator
    {
        protected readonly Int<Dispenser> m_SigmaIndex;
        protected readonly StandardUniformDistribution m_normal;
        private readonly Int<Dispenser> m_PotenzIndex;
        private readonly Int<Dispenser> m_GrenzeIndex;
        private readonly Int<Dispenser> m_MuIndex;

        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;

        public MetaNormalParetoAllocator(Int<Dispenser> MuIndex, Int<Dispenser> SigmaIndex, Int<Dispenser> PotenzIndex, Int<Dispenser> GrenzeIndex)
        { m_normal = new StandardUniformDistribution(); m_MuIndex = MuIndex; m_SigmaIndex = SigmaIndex;  m_PotenzIndex = PotenzIndex; m_GrenzeIndex = GrenzeIndex; }

        /// <summary>
        /// A request built from the sample and the grenze index is passed along with the values of
        /// mu, sigma and grenze; the potenz index is stored but not read here.
        /// </summary>
        public void DrawSample(IDispensation sample)
        { sample[Index] = MetaParetoNormalDistribution.Draw(
            m_normal.Draw(),
            sample[m_MuIndex], sample[m_SigmaIndex], sample[m_GrenzeIndex],
            new DispensationRequest(sample, m_GrenzeIndex))
            ; }
        /// <summary>
        /// Turns an existing input sample into the distribution's value in place, using the same
        /// parameters as DrawSample.
        /// </summary>
        public void ModifySample(IDispensation sample)
        {
            var input = (sample.CurrentPoll.RandomSample[Index] as IDoubleSampler);
            input.number = MetaParetoNormalDistribution.Draw(
                input.number,
                sample[m_MuIndex], sample[m_SigmaIndex], sample[m_GrenzeIndex],
                new DispensationRequest(sample, m_GrenzeIndex)
                );
        }
        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            if ((type & AllocationType.NormalDistribution) > 0) return new AllocationSkill(AllocationType.NormalDistribution, DrawSample);
            else if ((type & AllocationType.ModifyInputNormalDistribution) > 0)
            {
                if ((type & AllocationType.UniformDistribution) > 0) throw new NotSupportedException("gleichverteilter Input nicht unterstützt");
                if ((type & AllocationType.NormalInput) == 0) throw new NotSupportedException("nur normalverteilter Input unterstützt");
                return new AllocationSkill(AllocationType.ProviderModifyNormal, ModifySample);
            }
            throw new InvalidOperationException();
        }
        public AllocationType AllocationType =>
            AllocationType.Provider |
            AllocationType.NormalInput |
            AllocationType.ModifyInputNormalDistribution |
            AllocationType.NormalDistribution;
    }
    /// <summary>
    /// Computes the GARCH volatility sigma_t = sqrt(s0 + s1*eps_{t-1}^2 + s2*sigma_{t-1}^2) and can
    /// also emit the same formula as code text.
    /// </summary>
    public class SigmaGarchAllocator : IAllocator,ICodeGenerator
    {
        protected readonly Int<Dispenser> m_EpsilonIndex;
        private readonly double m_s0;
        private readonly double m_s1;
        private readonly double m_s2;
        private readonly string rfid;

        public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;
        
        /// <summary>
        /// rfid is kept only for GenerateCode, which uses it to build the prefixed variable names.
        /// </summary>
        public SigmaGarchAllocator(Int<Dispenser> EpsilonIndex, double s0, double s1, double s2, string rfid) { m_EpsilonIndex = EpsilonIndex; m_s0 = s0; m_s1 = s1; m_s2 = s2; this.rfid = rfid; }

        /// <summary>
        /// Reads epsilon and its own sigma from the poll of the previous period. Example: s0 0.01,
        /// s1 0.1, s2 0.8, previous epsilon 0.5 and sigma 0.2 give sqrt(0.01 + 0.025 + 0.032) ≈
        /// 0.2588.
        /// </summary>
        public void DrawSample(IDispensation sample) { sample[Index] = Math.Sqrt(
            m_s0 +
            m_s1 * Math.Pow(sample.Poll(sample.Period - 1)[m_EpsilonIndex],2) +
            m_s2 * Math.Pow(sample.Poll(sample.Period - 1)[Index], 2)
            ); 
        }
        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
          
            // Only plain drawing is supported; there is no branch that modifies an input.
            if (type.HasFlag(AllocationType.UniformDistribution)) throw new NotSupportedException();
            else if (type.HasFlag(AllocationType.NormalDistribution)) return new AllocationSkill(AllocationType.NormalDistribution, DrawSample);
            throw new NotSupportedException();
        }
        public AllocationType AllocationType =>
            AllocationType.Provider |
            AllocationType.NormalDistribution;

        /// <summary>
        /// Only the "RandomBufAction" section produces output. Zero coefficients are left out, and
        /// numbers are written with the invariant culture so the decimal point is always a dot.
        /// </summary>
        void ICodeGenerator.GenerateCode(string section, CodingParameter cp)
        {
            if (section == "RandomBufAction")
            {
                var cache=new List<string>();
                if (m_s0 != 0) cache.Add(m_s0.ToString(CultureInfo.InvariantCulture));
                if (m_s1 != 0) cache.Add(string.Format("{0}*prev1.{1}_epsilon*prev1.{1}_epsilon", m_s1.ToString(CultureInfo.InvariantCulture), rfid));
                if (m_s2 != 0) cache.Add(string.Format("{0}*prev1.{1}_sigma*prev1.{1}_sigma", m_s2.ToString(CultureInfo.InvariantCulture), rfid));

                // Example: rfid "A", s0 0, s1 0.1, s2 0 writes
                // A_sigma=Math.Sqrt(0.1*prev1.A_epsilon*prev1.A_epsilon); if all coefficients are
                // 0, it writes A_sigma=0.0;.
                if (cache.Count==0) cp.writer.WriteLine(string.Format("{0}_sigma=0.0;", rfid));
                else cp.writer.WriteLine(string.Format("{0}_sigma=Math.Sqrt({1});", rfid, string.Join("+", cache.ToArray())));
            }
        }
        /// <summary>
        /// Nothing to register; the generated code uses only Math and the prev1 fields.
        /// </summary>
        void ICodeGenerator.RegisterEnvironment(CodingParameter cp) { }
    }
}
