/*
 * Gives each alternative and period a Normalizer whose interest expense comes from a dispo credit
 * model. CreateComponent picks the credit inventory per alternative: the plain credits for 0 and
 * the combined credits for 1. It also builds one start date per period, stepping a year at a time
 * from the first plan's key date. CreateEffects needs that state and connects negative bank
 * liability handling, no Thesaurierung and a DispoZinsaufwand over that inventory from the
 * period's start date. SaniJahresabschluss later reads this DispoZinsaufwand back from period 0.
 */
using norlebex.Divers;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using Evdavik.Aggr;
// using Evdavik.Algebra.Generic;
using Evdavik.BaseData;
using Evdavik.Documents;
// using Evdavik.Filter;
using Evdavik.Sim;
using static Evdavik.Sim.Effect;
using System;

namespace norlebex.Sanierung.Kredite
{
	public class SaniNormalizerComponent : SimComponent
	{
		/// <summary>
		/// Period p starts p years after the first plan's key date; period 3, for example, is the
		/// key date plus three years.
		/// </summary>
		protected DateTime[] startdate;

		public override void CreateComponent(SimSetup setup)
		{
			Evdavik.Aggr.ZinsaufwandMitSchwankung.OnCreateComponent(setup);

			IRDoc rdoc = setup.Context.Get<IRDoc>(Ctx.RDoc);
			IDocument doc = setup.Context.Get<IDocument>(Ctx.Document);
			// Slot 0 holds the plain credit inventory and slot 1 the combined one, matching the
			// alternative index used in CreateEffects.
			kreditinventare[0] = doc.Get<Kreditinventar>(KS.Kredite);
			kreditinventare[1] = (Kreditinventar)doc["NORLEBEX.KombiKredite"];

			startdate = new DateTime[setup.MaxPeriods];
			startdate[0] = rdoc.planungen[0].Stichtag;
			for (int p = 1; p < setup.MaxPeriods; ++p)
				startdate[p] = startdate[p - 1].AddYears(1);
		}

		public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
		{
			KreditDoc doc = setup.Context.Get<KreditDoc>(KS.KreditDoc);
			Normalizer normalizer = new Normalizer();
			NormalizerComponent nonEco = new GeneralNegativeBankverbindlichkeiten(new NegativeBVJARelation());
			normalizer.NegativeBankverbindlichkeiten = nonEco;

			// Setting Thesaurierung to null leaves this normalizer without a retention step.
			normalizer.Thesaurierung = null;

			ini.Normalizer = normalizer;

			var ssd = setup.Context.Get<IDocument>(Ctx.Document);
			var kombi = (Kreditinventar)ssd["NORLEBEX.KombiKredite"];
			foreach (var k in kreditinventare[ini.Alternative].NichtDispoKredite.kredite)
			{
				KalenderInterval tilgkal = new KalenderInterval(k.kalender, ZinsParam.EndDatumToAnfangsDatum(startdate[ini.Period]), 1, 0, 0);
			}

			ZinsParam zp = doc.ZinsParam();
			var ksinv = kreditinventare[ini.Alternative];
			DateTime firstdate = startdate[ini.Period];
			DispoParameter dParam = doc.Dispoparameter;
			IThreadedFaktoreninventar tfi = setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI);
			JARelation jarelation = new FixedJARelationBA()
			{
				zinsaufwand = "zinsaufwendungenDispo",
				verbindlichkeitenAusgleich = "verbindlichkeitenBanken",
				liquideMittelAusgleich = "liquideMittel"
			};
			// The last-but-one argument is true only for alternative 1, the restructuring
			// alternative.
			DispoZinsaufwand ca = new DispoZinsaufwand(zp, ksinv, firstdate, dParam, tfi,
				jarelation, ini.Alternative == 1, null);
			normalizer.ComputeZinsaufwand = ca;

			// Registers the dispo drawdown values with this period's result initializer.
			ca.RegisterInanspruchnahme(ini.ResultInitializer);
		}

		/// <summary>
		/// Filled in CreateComponent, so CreateEffects must run after it.
		/// </summary>
		protected Kreditinventar[] kreditinventare = new Kreditinventar[2];
	} // class SaniNormalizerComponent
} // namespace norlebex.Sanierung.Kredite
