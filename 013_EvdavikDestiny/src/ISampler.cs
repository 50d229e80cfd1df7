using System;
using System.CodeDom.Compiler;

namespace Evdavik.Destiny
{
  /// <summary>
  /// ISample beinhaltet die ISampler eines Polls, ueber den Index erreichbar.
  /// </summary>
  public interface ISample
  {
    ISampler this[Int<Dispenser> index] { get; }
    int Count { get; }
  }

  public interface ISampler
  {
    double this[int index] { get; set; }
    int Length { get; }
    /// <summary>
    /// SimultanerEintritt calls this on its slots in periods without an occurrence.
    /// </summary>
    void Reset();
    SampleProperties properties { get; set; }
    Sim.ICompetence Competence { get; }
  }

  [Flags]
  public enum SampleProperties
  {
    /// <summary>
    /// no properties
    /// </summary>
    unknown = 0,
    /// <summary>
    /// Flags combine, for example inuse | nonzero = 3.
    /// </summary>
    inuse = 0x1,
    nonzero = 0x02,
    constant = 0x04
  }

  [Flags]
  public enum SamplerStyle
  {
    /// <summary>
    /// Schadensverteilung reports SimpleDouble; the Poisson occurrence type reports Unknown.
    /// </summary>
    Unknown = 0, SimpleDouble = 0x1, Constant = 0x2, Loopwise = 0x4,
    Adder = SimpleDouble, // one double per draw (037 AbhaengigeSchaeden)
    OneSamplePerPeriod = Unknown // 088: a buffer object (per cluster values) drawn per period
  }

  public interface IDoubleSampler : ISampler
  {
    double number { get; set; }
  }

  public interface IDrawingSampler : IDoubleSampler, ISampler
  {
    void Draw(IDispensation disp);
    void DrawLocked(IDispensation disp);
    void ModifyInputUniform(IDispensation disp);
  }

}
