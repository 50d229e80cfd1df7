/*
 * Derives a cash flow statement from two annual statements, reading each item by name from the
 * current year and the previous year. Diff gives year-over-year changes, and the flow methods
 * build on each other. The EBIT flow plus working-capital changes gives the operating flow, adding
 * investment gives the flow before financing, and MittelflussSonstige is the remainder that ties
 * the total to the change in WPundLiMi.
 */
using System.Windows.Forms;
// using Evdavik.Model;
using System.Resources;
using System;
// using Evdavik.BaseModules;
// using Evdavik.Ratios;
// using Evdavik.Presentation;
using Evdavik.Aggr;
// using Evdavik.Data;
using Evdavik.Sim;
// using Evdavik.Docs;
using Evdavik.Properties;
using norlebex.Massnahmen;
using teldarel.MJPlanung;
using teldarel.data;
using norlebex.uprofil;
// (unused) using rangeproperties = Evdavik.Utilities.Range;


namespace norlebex.FinanzNav
{
	public class CashflowRechnung
	{
		protected Jahresabschluss jahr, vorjahr;
		public CashflowRechnung(Jahresabschluss jahr, Jahresabschluss vorjahr)
		{
			this.jahr = jahr;
			this.vorjahr = vorjahr;
		}
		public double Last(string member) => jahr[member];
		public double Diff(string member) => jahr[member] - vorjahr[member];
		/// <summary>
		/// Example: jahr 80, vorjahr 100 gives 20 here and 0 from AbgeschnDiff; jahr 120 gives 0
		/// here and 20 there.
		/// </summary>
		public double NegAbgeschnDiff(string member) => -Math.Min(jahr[member] - vorjahr[member], 0);
		public double AbgeschnDiff(string member) => Math.Max(jahr[member] - vorjahr[member], 0);
		/// <summary>
		/// Additions to fixed assets count as outflow, disposals as inflow.
		/// </summary>
		public double MittelflussInvestition() => -jahr["ZugaengeAV"] + jahr["AbgaengeAV"];
		/// <summary>
		/// Because MittelflussSonstige is Diff("WPundLiMi") minus the other two terms, this sum
		/// always equals Diff("WPundLiMi").
		/// </summary>
		public double Fondsveraenderungen() => MittelflussVorFinanzierung() + MittelflussAusFinanzierung() + MittelflussSonstige();
		/// <summary>
		/// Capital, distribution and deposit items are taken as current-year values, while the loan
		/// items enter as year-over-year differences.
		/// </summary>
		public double MittelflussAusFinanzierung() => jahr["delta_Kapital"] - jahr["delta_Auschüttung"] + Diff("delta_Gllsch_Darl") +
			jahr["EinlagenEntnahmen"] + Diff("delta_lgfr_Kredite") + Diff("delta_kfr_Kredite") + Diff("delta_lfr_Konzernverb");

		public double MittelflussVorFinanzierung() => MittelflussGeschaeft() + MittelflussInvestition();
		/// <summary>
		/// Increases in inventory and receivables reduce the flow, and increases in payables add to
		/// it.
		/// </summary>
		public double MittelflussGeschaeft() => MittelflussEBIT()-Diff("vorratsvermoegen") - Diff("ForderungenLuL") - Diff("ForderungenKonzern") - Diff("ForderungenSonstige") + Diff("VerbindlichkeitenLuL") + Diff("DiverseKurzfrVerbindlichkeiten");
		/// <summary>
		/// Provisions only add their increase; a decrease is cut off at 0 and ignored.
		/// </summary>
		public double MittelflussEBIT() => jahr["EBITDA"] + AbgeschnDiff("Sozialkapital") + AbgeschnDiff("sonstigeLangfristigeRckstl") + jahr["Finanzergebnis"] - jahr["EuESteuern"];
		public double MittelflussSonstige() => Diff("WPundLiMi") - MittelflussAusFinanzierung() - MittelflussVorFinanzierung();
	}


}
