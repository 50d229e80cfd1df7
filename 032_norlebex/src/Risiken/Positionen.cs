/*
 * Holds the property IDs that the rating-impact code uses to index period data and results, each
 * built from a string converted to IDType<Prop>.
 */
using Evdavik;
using Evdavik.Properties;

namespace norlebex.Risiken
{
  internal static class Positionen
  {
    public static IDType<Prop> umsatzerloese = "umsatzerloese";
    public static IDType<Prop> materialaufwand = "materialaufwand";
    public static IDType<Prop> EBITDASchaden = "EBITDASchaden";
    //damals gab es nur gesilosierte Position FAAV zur Berechnung des Ratings
    public static IDType<Prop> ImpairmentSchaden = "ImpairmentSchadenFAAV";
    public static IDType<Prop> EBITSchaden = "EBITSchaden";
    public static IDType<Prop> gezKapital = "gezKapital";
    /// <summary>
    /// The target position: rating thresholds are set on it, and results are looked up by it
    /// together with a threshold value.
    /// </summary>
    public static IDType<Prop> Finanzrating = "Finanzrating";

    /// <summary>
    /// Ausgleicher reads this value from a period and stores it as the compensator's fkzins.
    /// </summary>
    public static IDType<Prop> impliziterZinssatz = "ImpliziterZinssatz";
    public static IDType<Prop> verbindlichkeitenBankenGesamt = (IDType<Prop>)"verbindlichkeitenBankenGesamt";
  }
}
