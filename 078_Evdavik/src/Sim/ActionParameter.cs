using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Destiny;
using Evdavik.Sim.Debugging;

namespace Evdavik.Sim
{
  /// <summary>
  /// Art des Systems:
  /// * bereitet Ergebnisse auf die an den Einzelnen Aktionen und verantwortlichen zurückgeliefert werden
  /// * bereitet die Ergebnisse für die an der Optimierung Beteiligten zur verfügung.
  /// * stellt fehlerhafte Einstellungen oder Eigenschaften fest
  /// </summary>
  public class ActionParameter : RandomParameter
  {
    /// <summary>
    /// Nummer der gerade betrachteten Alternative
    /// </summary>
    public int alternative;
    /// <summary>
    /// Gerade zu berechnende Alternative für diesen Thread
    /// </summary>
    public ThreadAlternative alt;
    /// <summary>die verschiedenen Eigenschaften einer bestimmten Periode der Simulation</summary>
    public PropertyProvider simperiod;
    /// <summary>Bezugstabelle für die Simulation</summary>
    public readonly IReadonlyTemplate SimTemplate;
    public ThreadAlternativePeriod threadperiod;
    /// <summary>Multiplikatoren</summary>
    public readonly MultiplierList ml;
    /// <summary>Summanden resp. diskrete Variablen</summary>
    public readonly AdderList al;

    #region Ergebnisbezogen

    /// <summary>Ergebniswürfel</summary>
    public readonly DropZone.DropZone DropZone;
    /// <summary>Ergebniswürfel des Threads</summary>
    public readonly DropVector DropVector;
    /// <summary>Persistenzobjekt zum Hinzufügen von Ergebniszeilen.</summary>
    public readonly Destiny.Destiny destiny;

    #region  DEBUGGING
    public DebugItemData debugtable { get; set; }
    #endregion
    #endregion

    /// <summary>Information für die einzelnen Aktionen/Gesetze über den in ihrem Verantwortungsbereich aktuell zu bearbeitenden Kontext</summary>
    public readonly SimulationContext SimContext;
    public readonly SimulationContext ThreadContext;
    public readonly Problems problems;
    public ThreadLoop TLoop;

    /// <summary>
    /// Takes lists, template, problems and drop zone from the initializer; every thread gets its
    /// own ActionParameter with its own multiplier and adder lists.
    /// </summary>
    public ActionParameter(int thread, Effect.Initializer ini, SimulationContext context, Destiny.Destiny destiny)
      : base(thread)
    {
      #region ActionParameter Period in 0 initialisieren.
      // The period starts at 0, so SetAlternative reads the first period until it is moved on.
      this.m_period = 0;
      #endregion

      this.alternative = 0;
      this.simperiod = null;
      this.SimContext = context;
      this.ThreadContext = new SimulationContext();
      this.SimTemplate = ini.SimTemplate;
      this.ml = new MultiplierList(ini.MultiplierList.Names, thread, ini.SimTemplate);
      this.al = new AdderList(ini.AdderList, ini.SimTemplate, thread);
      this.problems = ini.problems;
      this.DropZone = ini.DropZone;
      // Each thread gets its own drop vector from the shared drop zone.
      this.DropVector = ini.DropZone.CreateDropVector(thread, new IResultNameComparer());
      this.destiny = destiny;
    }

    /// <summary>
    /// Must be called before ApplyAdder, ApplyMultiplier or Stage, because simperiod, threadperiod
    /// and alt stay null until then.
    /// </summary>
    public void SetAlternative(int alternative, ThreadAlternative a)
    {
      this.alternative = alternative;
      this.alt = a;
      // Uses the current period, so after the period changes both entries have to be fetched again
      // by calling this again.
      this.simperiod = alt.simperiods[m_period];
      this.threadperiod = alt.periods[m_period];
    }

    public override void Validate(ICompetence comp, object source)
    {
    }

    /// <summary>Stage der Aktion zurückgeben, mit der die Ergebnisse verbunden werden sollen.</summary>
    public IDType<Stage> Stage
    {
      get
      {
        // Throws if no alternative has been set yet.
        return alt.Abort.Stage;
      }
    }

    /// <summary>Summanden auf den Position aufaddieren</summary>
    public void ApplyAdder()
    {
      // Books every nonzero summand onto the current period.
      al.Apply(simperiod);
    }

    /// <summary>Die Eigenschaften per Multiplikator multiplizieren</summary>
    public void ApplyMultiplier()
    {
      // Works on the current period, so SetAlternative has to come first.
      ml.SelfMultiply(simperiod);
    }
  }
}
