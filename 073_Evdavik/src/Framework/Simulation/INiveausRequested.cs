using System.Collections.Generic;

namespace Evdavik.Framework.Simulation {
  /// <summary>
  /// Read-only description of the requested formulas for the requested level for a simulation.
  /// </summary>
  public interface INiveausRequested {
    /// <summary>
    /// Levels of the requested values.<br/>
    /// The levels are ordered.
    /// </summary>
    IEnumerable<double> Niveaus { get; }

    /// <summary>
    /// Number of requested levels.
    /// </summary>
    int Length { get; }

    double this[string key] { get; }

    /// <summary>
    /// Position of a key, for use with the integer indexer.
    /// </summary>
    int IndexOf(string key);
    double this[int index] { get; }
  }
}
