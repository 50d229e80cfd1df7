namespace Evdavik.Sim {
  /// <summary>
  /// Der dritte Coordinator für die Daten einer Simulation. Der erste ist der Speicher, der Dimensionen mode-abhängig 
  /// verwaltet, der zweite steuert die Auswertung und dieser hier gabelt die Simulationsdurchläufe.
  /// </summary>
  public interface ICompetence {
    /// <summary>
    /// Indexes of the current thread, period and alternative of the run this context belongs to.
    /// </summary>
    int Thread { get; }
    int Period { get; }
    int Alternative { get; }
  }
}
