/*
 * Splits risks that have a referrer and also carry damages. Each such risk gets a clone holding
 * the damages, the original has its damages cleared, the clones join the inventory, and the user
 * is told to save. A message appears for each split risk and then once more in total; nothing
 * happens when no risk qualifies.
 */
using Evdavik;
using Evdavik.Documents;
// using Evdavik.ExtensionMethods;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Risiken
{
	public static class Dateinachbearbeitung
	{
		public static void RisikenMitReferrerAnpassen(IDocument document)
		{
			var ri = document.Risikoinventar();
			// Materialized so Any and the later Select work on the same list.
			var risikenMitReferer = ri.Risiken.Where(r => r.HasReferer && r.HatSchaeden()).ToList();
			if (!risikenMitReferer.Any())
				return;
			var newRisks = risikenMitReferer.Select(SchadenInNeuesRisikoÜbertragen).ToArray();
			ri.AddRange(newRisks);
			var meldung = _CentralServices.Translator(Central.Instance)["Risiko.MeldungBeiRefererUndSchadenSplit"];
			// A result equal to the key counts as a missing translation and is replaced by the
			// built-in German text.
			if (meldung == "Risiko.MeldungBeiRefererUndSchadenSplit")
			{
				meldung = "Mindestens ein Risiko mit einer Verknüpfung zu Planungsunsicherheiten enthielt zusätzliche Schadensinformationen.\n " +
					"Diese Risiken wurden aufgeteilt und die Schadensinformationen in Kopien der Risiken übertragen.\n " +
					"Um die Änderungen beizubehalten müssen Sie die Datei speichern.";
			}
			_CentralServices.Console(Central.Instance).Prompt(meldung, ConsoleCategory.Information);
		}

		static teldarel.data.Risiko SchadenInNeuesRisikoÜbertragen(teldarel.data.Risiko risikoMitRefererUndSchaden)
		{
			// The clone is made before the damages are reset so it keeps them.
			var newRisk = NeuesRisikoMitSchadenErzeugen(risikoMitRefererUndSchaden);
			SchadenEntfernen(risikoMitRefererUndSchaden);
			return newRisk;
		}

		static void SchadenEntfernen(teldarel.data.Risiko risikoMitRefererUndSchaden)
		{
			 risikoMitRefererUndSchaden.ResetSchaeden();
		}

		static teldarel.data.Risiko NeuesRisikoMitSchadenErzeugen(teldarel.data.Risiko risikoMitRefererUndSchaden)
		{
			var newRisk = (teldarel.data.Risiko)risikoMitRefererUndSchaden.Clone();
			var alterTitel = newRisk.titel;
			// The suffix marks the clone; the original keeps its title.
			newRisk.titel += " (mit Schaden)";
			var meldung = "Das Risiko\n" + alterTitel + "\n mit einer Verknüpfung zu Planungsunsicherheiten enthielt zusätzliche Schadensinformationen.\n" +
				"Dieses Risiko wurde aufgeteilt und die Schadensinformationen in\n" + newRisk.titel + "\nübertragen.\n" +
				"Um die Änderungen beizubehalten müssen Sie die Datei speichern.";
			_CentralServices.Console(Central.Instance).Prompt(meldung, ConsoleCategory.Information);
			return newRisk;
		}
	}
}
