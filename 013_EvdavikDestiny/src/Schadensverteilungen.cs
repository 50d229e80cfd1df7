/*
 * Defines the allocator contract and loss distributions that fill per-dispenser slots of an
 * IDispensation. A caller requests an AllocationSkill with GetAllocationSkill and then invokes its
 * AllocationFunction on the dispensation. Depending on the flags, the base class returns
 * DrawSample, ModifySample, or a poll sampler's own Draw or ModifyInputUniform. Distributions also
 * create sampler buffers and cache them in m_sample by competence. Index must be assigned before
 * any allocation function runs.
 */
using System;
using System.Collections;
using System.CodeDom.Compiler;
using System.Collections.Generic;

namespace Evdavik.Destiny
{
  public delegate void AllocationFunction(IDispensation sample);

  public interface IAllocator
  {
    AllocationType AllocationType { get; }
    AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp);
    Int<Dispenser> Index { get; set;}
  }
  #region Schadensverteilungen

  /// <summary>
  /// Several aliases share a value, so HasFlag with Provider tests the same bit as Drawing. Any
  /// alias equal to 0 makes HasFlag return true for every value.
  /// </summary>
  [Flags]
  public enum AllocationType
  {
    /// <summary>
    /// DrawOrModify is the mask of both basic kinds; SimultanerEintritt compares against it to
    /// demand Drawing without Modifying.
    /// </summary>
    Drawing = 1, Modifying = 2, DrawOrModify = 3,
    Constant = 4, MultipleNumbers = 8,
    InputUniform = 0x100, InputNormal = 0x200, Input = InputNormal | InputUniform,
    OutputUniform = 0x400, OutputNormal = 0x800, Output = OutputNormal | OutputUniform,
    DrawLocked = 0x1000,
    /// <summary>
    /// DirectSampling makes Schadensverteilung hand out the poll's IDrawingSampler methods instead
    /// of its own DrawSample or ModifySample.
    /// </summary>
    DirectSampling = 0x2000,
    // names the time series processes (083) ask under
    Provider = Drawing, Initial = Drawing, NormalDistribution = Drawing, PreSample = Modifying,
    NormalInput = InputNormal, ModifyInputNormalDistribution = Modifying | InputNormal,
    ModifyInputUniformDistribution = Modifying | InputUniform, ProviderModifyNormal = Modifying | InputNormal,
    UniformDistribution = OutputUniform, Sequential = 0x4000,
    Default = Drawing, // what RegisterA uses when no type is given (050 JitterEffect)
    Override = Drawing, Sample = Drawing, // 088: a yearly allocator drawn in its period (replaces the one before), a scenario selection
    // sampling kinds the dispensers do not tell apart
    Sampling = 0, PerPeriod = 0, SameOnY = 0, SampleCycle = 0, ForEach = 0, HyperPrior = 0,
    // short names of the risk catalogue (037): A drawing, P several losses per draw, Common locked draw
    None = 0, A = Drawing, P = MultipleNumbers, Common = DrawLocked,
    Alternatives = 0 // 043: one draw per alternative
  }

  /// <summary>
  /// Base for distributions that draw one double per dispenser. It serves as allocator, sampler
  /// source and IDistribution at once, and subclasses supply Draw() and Draw(niveau).
  /// </summary>
  public abstract class Schadensverteilung : IDumpable, IAllocator, ISampleBufferProvider, IDistribution
  {
    /// <summary>
    /// Starts as the default generator of the central Randomizer and can be replaced through
    /// IDistribution.Generator; in the shown code only DrawLocked draws from it.
    /// </summary>
    protected Generator m_generator;

    public virtual void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine(ToString());
    }

    /// <summary>
    /// Starts invalid; DrawSample and ModifySample index the dispensation with it, so it must be
    /// set before either runs.
    /// </summary>
    public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;


    /// <summary> Draw aufrufen, um eine Zufallszahl zu erzeugen.
    /// </summary>
    public abstract double Draw();
    public abstract double Draw(double niveau);

    public string name { get; set; }
    protected List<ISampler> m_sample = new List<ISampler>(); // available competences

    protected Schadensverteilung()
    {
      Index = Int<Dispenser>.Invalid;
      m_generator = Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator();
    }
    public virtual double Draw(IDispensation param)// Propertyauswertung
    {
      return Draw();
    }
    /// <summary>
    /// Locks on the generator instance so threads sharing it do not interleave its state updates,
    /// then maps the drawn uniform through Draw(niveau).
    /// </summary>
    public double DrawLocked()
    {
      lock (m_generator)
        return Draw(m_generator.NextDouble());
    }
    Generator IDistribution.Generator
    {
      set
      {
        m_generator = value;
      }
      get
      {
        return m_generator;
      }
    }
    public virtual ISampler CreateBuffer(Sim.ICompetence rp) // to generate Buffer for Simulation
    {
      // A cached sampler is reused only when both thread and period match. A new sampler is built
      // with the thread and the period.
      foreach (var potentialsample in this.m_sample)
        if (potentialsample.Competence.thread == rp.thread
          && potentialsample.Competence.period == rp.period)
          return potentialsample;

      // The new sampler's competence carries only thread and period; alternative is not set here.
      var newsampler = new SimpleDrawingSampler(this, new Sim.Competence() { thread = rp.thread, period = rp.period });
      m_sample.Add(newsampler);
      return newsampler;
    }
    public virtual SamplerStyle StyleOfSampler
    {
      get { return SamplerStyle.SimpleDouble; }
    }
    /// <summary>
    /// Writes a fresh Draw() into the slot at Index, overwriting whatever was there.
    /// </summary>
    public virtual void DrawSample(IDispensation sample)
    {
      sample[this.Index] = Draw();
    }

    /// <summary>
    /// Uses the current slot value as the level for Draw(niveau). For example, a uniform 0.3
    /// already in the slot is replaced by the distribution's value at level 0.3.
    /// </summary>
    public void ModifySample(IDispensation sample)
    {
      sample[Index] = Draw(sample[Index]);
    }
    /// <summary>
    /// Drawing takes precedence when both Drawing and Modifying are requested. With DirectSampling,
    /// the function is bound to the sampler in the current poll at Index, as that poll stands at
    /// this call. That sampler must implement IDrawingSampler for the cast to succeed.
    /// </summary>
    AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
    {
      if (type.HasFlag(AllocationType.Drawing))
      {
        if (!type.HasFlag(AllocationType.DirectSampling))
        {
          return new AllocationSkill(AllocationType.Drawing, new AllocationFunction(DrawSample));
        }
        else
        {
          return new AllocationSkill(AllocationType.Drawing | AllocationType.DirectSampling, new AllocationFunction(((IDrawingSampler)disp.CurrentPoll.RandomSample[this.Index]).Draw));
        }
      }
      else if (type.HasFlag(AllocationType.Modifying))
      {
        if (type.HasFlag(AllocationType.DirectSampling))
        {
          return new AllocationSkill(AllocationType.Drawing | AllocationType.DirectSampling, new AllocationFunction(((IDrawingSampler)disp.CurrentPoll.RandomSample[this.Index]).ModifyInputUniform));
        }
        else
        {
          // The tag adds InputUniform: the slot must already hold a uniform level before
          // ModifySample runs.
          return new AllocationSkill(AllocationType.Modifying | AllocationType.InputUniform, new AllocationFunction(ModifySample));
        }
      }

      throw new InvalidOperationException("Schadensverteilung not drawing or modifying");
    }
    public virtual AllocationType AllocationType
    {
      get { return IsConst ? AllocationType.Constant : AllocationType.Drawing | AllocationType.Modifying | AllocationType.InputUniform; }
    }
    public virtual bool IsConst
    {
      get { return false; }
    }
    public virtual bool MultipleSchaeden
    {
      get { return false; }
    }
    public virtual double DistributionPossibility()
    {
      return 1.0;
    }
    public virtual int MinimumSample()
    {
      return 1;
    }
  }

  #region SchadensverteilungPoisson

  /// <summary>
  /// Uses the Poisson count itself as the loss value. The PoissonRandom is locked on each draw so
  /// threads sharing one instance do not interleave.
  /// </summary>
  public class SchadensverteilungPoisson : Schadensverteilung
  {
    protected readonly PoissonRandom m_zufall;
    public SchadensverteilungPoisson(double erwartungswert)
    {
      // A lambda of 0.5 throws, while 1.0 is accepted.
      if (erwartungswert < 1)
        throw new ArgumentException("Poisson Lambda < 1 nicht definiert");

      m_zufall = new PoissonRandom(erwartungswert);
    }
    public override double Draw()
    {
      lock (m_zufall)
        return m_zufall.Next();
    }
    public override double Draw(double niveau)
    {
      throw new NotImplementedException();
    }
    public override string ToString()
    {
      return string.Format("{1}=Poissonverteilt Lambda={0}", m_zufall.Lambda, this.name);
    }
    public override int MinimumSample()
    {
      return 10000;
    }
  }
  #endregion SchadensverteilungPoisson

  /// <summary>
  /// Common occurrence for several losses. When the Occurence fires, every child allocator draws
  /// into its own slot. Otherwise this slot's sampler and every child's sampler are reset. Sampler
  /// buffers come from the supplied provider.
  /// </summary>
  public class SimultanerEintritt : IAllocator, ISampleBufferProvider
  {
    protected readonly Occurence eintritt;
    protected readonly ISampleBufferProvider bufferprovider;
    protected readonly IAllocator[] schaeden;

    public Int<Dispenser> Index { get; set; } = Int<Dispenser>.Invalid;

    public SimultanerEintritt(Occurence eintritt, ISampleBufferProvider bufferprovider, IAllocator[] schaeden)
    {
      this.eintritt = eintritt;
      this.schaeden = schaeden;
      Index = Int<Dispenser>.Invalid;
      this.bufferprovider = bufferprovider;
    }

    #region ISampleBufferProvider Members

    public ISampler CreateBuffer(Sim.ICompetence cpt)
    {
      return this.bufferprovider.CreateBuffer(cpt);
    }

    public SamplerStyle StyleOfSampler
    {
      get { return this.bufferprovider.StyleOfSampler; }
    }

    #endregion ISampleBufferProvider Members
    #region IAllocator Members

    public void DrawSample(IDispensation param)
    {
      // One GenerateOccurence result decides for all children, so in one call they either all draw
      // or all reset.
      if (this.eintritt.GenerateOccurence())
      {
        // Each child is asked for a fresh Drawing skill on every draw; a child that rejects
        // Drawing throws here.
        for (var i = 0; i < this.schaeden.Length; i++)
          this.schaeden[i].GetAllocationSkill(AllocationType.Drawing, param).allocation.Invoke(param);
      }
      else
      {
        param.CurrentPoll.RandomSample[this.Index].Reset();

        for (var i = 0; i < this.schaeden.Length; i++)
          param.CurrentPoll.RandomSample[this.schaeden[i].Index].Reset();
      }
    }

    AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
    {
      // Masks to the Drawing and Modifying bits. Drawing alone passes, even with DirectSampling
      // added, while Modifying alone, both bits, or neither bit throws.
      if ((type & AllocationType.DrawOrModify) != AllocationType.Drawing)
        throw new InvalidOperationException("only drawing is supported");

      return new AllocationSkill(AllocationType.Drawing, new AllocationFunction(this.DrawSample));
    }

    public AllocationType AllocationType
    {
      get { return AllocationType.Drawing; }
    }

    #endregion IAllocator Members
  }

  /// <summary>
  /// Compound loss: a Poisson count of occurrences, each contributing one loss drawn from
  /// m_schaden.
  /// </summary>
  public class SchadensverteilungEintrittPoisson : Schadensverteilung
  {
    protected readonly IDistribution m_schaden;
    protected readonly PoissonRandom m_zufall;

    public SchadensverteilungEintrittPoisson(IDistribution s, double lkl)
    {
      m_schaden = s;
      // Unlike SchadensverteilungPoisson, lkl may lie below 1; it must be greater than 0.
      if (lkl <= 0)
        throw new ArgumentException("Poisson-Eintrittswahrscheinlichkeit <=0");
      m_zufall = new PoissonRandom(lkl);
    }
    public override bool MultipleSchaeden
    {
      get { return true; }
    }
    /// <summary>
    /// Sums one m_schaden draw per occurrence. For example, a count of 3 adds three draws, and a
    /// count of 0 returns 0.
    /// </summary>
    public override double Draw()
    {
      int anzahl;
      lock (m_zufall)
        anzahl = m_zufall.Next();
      double schaden = 0;
      while (anzahl-- > 0)
        schaden += m_schaden.Draw();

      return schaden;
    }
    public override double Draw(double niveau)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// Caches one MultiSampler per thread regardless of period, unlike the base, which matches both
    /// thread and period.
    /// </summary>
    public override ISampler CreateBuffer(Sim.ICompetence cp)
    {
      foreach (var potential in this.m_sample)
        if (potential.Competence.thread == cp.thread)
          return potential;

      var newsampler = new MultiSampler(new Sim.Competence() { thread = cp.thread });
      this.m_sample.Add(newsampler);
      return newsampler;
    }
    public override SamplerStyle StyleOfSampler
    {
      get { return SamplerStyle.Unknown; }
    }

    /// <summary>
    /// Keeps each occurrence's loss separately in the current poll's sampler instead of summing
    /// them. The sampler at Index must be a MultiSampler.
    /// </summary>
    public override void DrawSample(IDispensation param)
    {
      var sample = param.CurrentPoll.RandomSample[this.Index] as MultiSampler;
      int anzahl;
      lock (m_zufall)
        anzahl = m_zufall.Next();

      // Each draw replaces the array, which is empty when the count is 0; filling runs from the
      // last index down to 0.
      sample.numbers = new double[anzahl];
      while (anzahl-- > 0)
        sample.numbers[anzahl] = m_schaden.Draw();
    }

    public override void Dump(IndentedTextWriter writer)
    {
      // Prints only lambda as a percentage, e.g. 0.05 appears as 5%.
      writer.WriteLine("Poisson-Eintrittswahrscheinlichkeit {0:0.##%}", m_zufall.Lambda);
      writer.Indent += 1;
      writer.Indent -= 1;
    }
    public override string ToString()
    {
      return string.Format("{2}={0:0.##%} Poisson-Eintrittswahrscheinlichkeit von {1}", m_zufall.Lambda, m_schaden.ToString(), name);
    }
  }
  /// <summary>
  /// Product of two other dispensers' slots, read from the dispensation at draw time. The
  /// parameterless Draw and Draw(niveau) both throw.
  /// </summary>
  public class SchadensverteilungMultiplikativIndexed : Schadensverteilung
  {
    protected readonly Int<Dispenser> m_schaden1, m_schaden2;
    protected readonly Dispenser m_v1, m_v2;
    public SchadensverteilungMultiplikativIndexed(Dispenser v1, Dispenser v2)
    {
      // Only the indexes are used to read values later, so both dispensers must be non-null with
      // valid indexes.
      if (v1 == null || !v1.Index.IsValid)
        throw new ArgumentException("SchadensverteilungMultiplikativIndexed.v1 < 0");
      if (v2 == null || !v2.Index.IsValid)
        throw new ArgumentException("SchadensverteilungMultiplikativIndexed.v2 < 0");
      m_schaden1 = v1.Index;
      m_schaden2 = v2.Index;
      m_v1 = v1;
      m_v2 = v2;
    }
    public override bool IsConst
    {
      get { return m_v1.IsConst && m_v2.IsConst; }
    }
    public override double Draw()
    {
      throw new NotImplementedException();
    }
    /// <summary>
    /// Slots holding 2.5 and 4.0 give 10.0; both must be filled before DrawSample calls this.
    /// </summary>
    public override double Draw(IDispensation param)
    {
      return param[m_schaden1] * param[m_schaden2];
    }
    public override double Draw(double niveau)
    {
      throw new NotImplementedException();
    }
    public override void DrawSample(IDispensation sample)
    {
      sample[this.Index] = Draw(sample);
    }
    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine(name + "=Multiplikativ verknüpfter Schaden");
      writer.Indent += 1;
      writer.WriteLine("[{0}]*[{1}]", m_schaden1, m_schaden2);
      writer.Indent -= 1;
    }
    public override double DistributionPossibility()
    {
      return 0.0;
    }
    public override int MinimumSample()
    {
      return 0;
    }
  }

  /// <summary>
  /// Scales another distribution by a constant, e.g. a draw of 200 with Factor 1.5 yields 300.
  /// Possibility and minimum sample pass through from the wrapped distribution.
  /// </summary>
  public class SchadensverteilungFactorized : Schadensverteilung
  {
    protected readonly Schadensverteilung m_schaden1;
    protected readonly double m_Factor;
    public SchadensverteilungFactorized(Schadensverteilung v1, double Factor)
    {
      m_schaden1 = v1;
      m_Factor = Factor;
    }
    public override double Draw()
    {
      return m_schaden1.Draw() * m_Factor;
    }
    public override double Draw(double niveau)
    {
      return m_schaden1.Draw(niveau) * m_Factor;
    }
    public override void Dump(IndentedTextWriter writer)
    {
      writer.WriteLine(name + "=Multiplikativ verknüpfter Schaden");
      writer.Indent += 1;
      m_schaden1.Dump(writer);
      writer.WriteLine(String.Format("Konstante: {0} :", m_Factor));
      writer.Indent -= 1;
    }
    public override string ToString()
    {
      return string.Format("{2}=[{0}]*[{1}]", m_schaden1.ToString(), m_Factor.ToString(), name);
    }
    public override double DistributionPossibility()
    {
      return m_schaden1.DistributionPossibility();
    }
    public override int MinimumSample()
    {
      return m_schaden1.MinimumSample();
    }
  }

  /// <summary> Schadensverteilung mit Memory.
  /// </summary>
  public class SchadensverteilungWithHistory : Schadensverteilung
  {
    protected readonly IAllocator m_schaden;
    protected readonly int m_Skip;
    protected readonly BitArray m_history;
    protected readonly int m_period;

    /// <summary>
    /// SkipAfterOccurence must be positive. The history holds one bit per period up to MaxPeriods,
    /// and the period starts at -1.
    /// </summary>
    public SchadensverteilungWithHistory(IAllocator s, int SkipAfterOccurence, int MaxPeriods)
    {
      if (SkipAfterOccurence <= 0)
        throw new ArgumentException("Class SchadensverteilungWithHistory Should not be used, if SkipAfterOccurence<=0");
      m_schaden = s;
      m_Skip = SkipAfterOccurence;
      m_history = new BitArray(MaxPeriods);
      m_period = -1;
    }
    /// <summary>
    /// Both Draw overloads throw, so the inherited DrawSample, ModifySample and DrawLocked throw as
    /// well.
    /// </summary>
    public override double Draw()
    {
      throw new NotImplementedException("call Next() for this class");
    }
    public override double Draw(double niveau)
    {
      throw new NotImplementedException("call Next() for this class");
    }
  }

  #endregion Schadensverteilungen
}
