using System;
using System.Xml.Serialization;
using System.CodeDom.Compiler;

using Evdavik.Algebra;

namespace Evdavik.Destiny
{
  /// <summary>
  /// Random Number Generation Options
  /// </summary>
  public enum RNCOption
  {
    /// <summary>
    /// No Save or Load Randomizer
    /// </summary>
    None = 0,
    /// <summary> 
    /// Save Randomizer
    /// </summary>
    Save = 1,
    /// <summary> 
    /// Load and do not Save Randomizer
    /// </summary>
    Load = 2
  }
  /// <summary>
  /// Schadensverteilung implements both IAllocator and IDistribution.
  /// </summary>
  public interface ISchadensverteilung
  {
    IAllocator Allocator { get; }
    IDistribution Distribution { get; }
  }
}
