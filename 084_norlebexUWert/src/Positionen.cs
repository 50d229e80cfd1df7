/*
 * Names of the plan positions and simulation results that the valuation reads, each an
 * IDType<Prop> built from its string, so that components and labels share one spelling;
 * EndwertPreisNamer keys its labels by EndwertPreis, Exitpreis, RMSplitted and Risikoprofil.
 */
using Evdavik;
using Evdavik.Properties;

namespace norlebex.UWert
{
  /// <summary>Position and result names the valuation reads from the plan and the simulation (as the other parts' Positionen).</summary>
  public static class Positionen
  {
    public static IDType<Prop> EBIT = "EBIT";
    public static IDType<Prop> EigenkapitalrenditeNachSteuern = "EigenkapitalrenditeNachSteuern";
    /// <summary>
    /// EndwertComponent requests this result in the exit year, and its PreisSource reports under
    /// this name.
    /// </summary>
    public static IDType<Prop> EndwertPreis = "EndwertPreis";
    public static IDType<Prop> Exitpreis = "Exitpreis";
    public static IDType<Prop> FesteAusschuettung = "FesteAusschuettung";
    public static IDType<Prop> GKR_ROCE = "GKR_ROCE";
    public static IDType<Prop> Gewinnvortrag = "Gewinnvortrag";
    public static IDType<Prop> RMSplitted = "RMSplitted";
    public static IDType<Prop> Risikoprofil = "Risikoprofil";
    public static IDType<Prop> betriebsnotwendigesVermoegenCE = "betriebsnotwendigesVermoegenCE";
    public static IDType<Prop> eigenkapitalquote = "eigenkapitalquote";
    public static IDType<Prop> umsatz = "umsatz";
    public static IDType<Prop> unsichereAusschuettung = "unsichereAusschuettung";
    public static IDType<Prop> verbindlichkeitenBanken = "verbindlichkeitenBanken";
  }
}
