using System.CodeDom.Compiler;

using Evdavik.Sim;

namespace Evdavik.Destiny
{
  public interface IRandomRequest
  {
    double Draw();
  }
}

namespace Evdavik.Sim
{
  /// <summary>
  /// Competence is a three dimensional construct of thread x period x alternative
  /// Dimensions describe the perspective of the world. Most competences retrieve
  /// simulated values representing the actual state at the actual perspective.
  /// </summary>
  public interface ICompetence
  {
    /// <summary>
    /// represents the thread, can be negative for reference threads
    /// </summary>
    int thread { get; }
    /// <summary>
    /// represents the period. higher values represent time spans further in the future
    /// </summary>
    int period { get; }
    /// <summary>
    /// allows for modeling the state at a certain point of time under differnent assumptions
    /// </summary>
    int alternative { get; }
    // the same three under the names most callers read
    int Thread { get; }
    int Period { get; }
    int Alternative { get; }
  }
}

namespace Evdavik.Destiny
{
  public interface IDistributionRange
  {
    double Minimum { get; }
    double Maximum { get; }
  }

  /// <summary>
  /// Draw(niveau) maps a given level onto the distribution. Setting Generator replaces the source
  /// of randomness.
  /// </summary>
#if IDISTRIBUTION_REPEAT // built from IDistribution.cs (same members)
  public interface IDistribution
  {
    double Draw();
    double Draw(double niveau);
    double DrawLocked();
    Generator Generator { get; set; }
  }
#endif

  public interface ISampleBufferProvider
  {
    /// <summary>
    /// Implementations may return a cached sampler for a matching competence instead of a new one.
    /// </summary>
    ISampler CreateBuffer(ICompetence rp);
    SamplerStyle StyleOfSampler { get; }
  }

  public interface IDumpable
  {
    void Dump(IndentedTextWriter writer);
  }

}
