namespace Evdavik.Framework.Simulation {
  /// <summary>
  /// Central keys of the simulation framework.
  /// </summary>
  public static class Sole {
    /// <summary>
    /// Confidence levels the reports ask of a simulation ("cockpit", ...).
    /// </summary>
    public static readonly CentralKey<INiveausRequested> NiveausRequested = "NiveausRequested";
  }
}
