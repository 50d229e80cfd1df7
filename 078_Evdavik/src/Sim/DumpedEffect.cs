namespace Evdavik.Sim
{
  /// <summary>
  /// Eintrag für einen Effekt, der von der Dump Methode ausgegeben wurde.
  /// </summary>
  public class DumpedEffect
	{
		
    /// <summary>
    /// Kennung, unter der der Effekt von der Dump-Methode ausgegeben wurde.
    /// </summary>
    public string effectID;
		
    /// <summary>
    /// der ausgegebene Effekt.
    /// </summary>
    public Effect effect;
		
    /// <summary>
    /// die Periode, in der der Effekt ausgegeben wurde.
    /// </summary>
    public int period;
		
    /// <summary>
    /// die Alternative zu welcher die Wirkung gehört.
    /// </summary>
    public int alternative;
  }
}
