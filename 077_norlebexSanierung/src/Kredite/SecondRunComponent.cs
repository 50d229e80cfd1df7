/*
 * Prepares the second restructuring run once per simulation setup. It sets the valuation
 * parameters to the "cockpit" level and risk-adjusted pre-tax equity return, and builds a
 * risk-adjusted WACC from them. It then continues the unique credit IDs from the standard
 * inventory into the restructuring inventory and stores a SaniSecondRun under the context key
 * "SecondRun". No effects are added per period.
 */
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using norlebex.UWert;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Framework.Simulation;
using Evdavik.Sim;
using static Evdavik.Sim.Effect;
using System.Linq;

namespace norlebex.Sanierung.Kredite
{
	public class SecondRunComponent : SimComponent
	{
		public static readonly SimContextMember<SaniSecondRun> ctxSecondRun = "SecondRun";

		//------------------------------------------------------------

		public override void CreateComponent(SimSetup setup)
		{
			setup.Context.Get<IRDoc>(Ctx.RDoc);

			var doc = setup.Context.Get<IDocument>(Ctx.Document);
			ACParam lp = doc.Get<ACParam>(SimResult.AC);
			WachstumsParameter wachstum = doc.Get<WachstumsParameter>(VC.WACHSTUM);
			Faktoreninventar rfi = doc.Get<Faktoreninventar>(RF.RFI);
			UnternehmenswertParameter pUW = doc.Get<UnternehmenswertParameter>(VC.UWPARAMETER);

			SaniDocument dok = new SaniDocument(doc);

			KreditDoc kdoc = new KreditDoc(doc);

			// These two assignments change the shared UnternehmenswertParameter before the WACC is
			// built from it.
			pUW.Niveau = Central.Instance.Get<INiveausRequested>(Evdavik.Framework.Simulation.Sole.NiveausRequested)["cockpit"];
			pUW.eigenkapitalzinstyp = EKZinsTyp.risikoadjustierteVorsteuerKapitalrendite;

			WACC wacc = new WACCRisikoadjustiert(pUW);

			// The value returned by CreateUniqueIDs on the standard inventory is the start ID for
			// the restructuring inventory.
			int startuid = kdoc.kreditinventar.CreateUniqueIDs(1);
			var nbadoc = (Kreditinventar)doc["NORLEBEX.SaniKredite"];
			nbadoc.CreateUniqueIDs(startuid); // mappt immer

			var kombikredit = (Kreditinventar)doc["NORLEBEX.KombiKredite"];
			if (pUW.fremdkapitalzinstyp == FKZinsTyp.varianteOhneZins)
			{
				double[,] arr = new double[setup.MaxPeriods, 2];
				for (int p = 0; p < setup.MaxPeriods; ++p)
				{
					arr[p, 1] = kombikredit.RestschuldRecoveryEUR(doc, p, true)
						/ kombikredit.RestschuldEUR(doc, p);
				}
				kombikredit = doc.Get<Kreditinventar>(KS.Kredite);
				for (int p = 0; p < setup.MaxPeriods; ++p)
				{
					arr[p, 0] = kombikredit.RestschuldRecoveryEUR(doc, p, false)
						/ kombikredit.RestschuldEUR(doc, p);
				}
			}

			double rlz = 0.0;

			// The value changes are based on the restructuring parameters and the equity of the
			// last previous period. The abort condition comes from the AC parameters.
			setup.Context.Set(ctxSecondRun, new SaniSecondRun(setup, new UWDocument(doc), wacc,
				new Wertaenderungen(dok.sp, setup.PrevPeriods.Last()["eigenkapital"]), wachstum.WachstumsrateUmsatz2, lp.AbortCondition, rlz));
		}

		//------------------------------------------------------------

		public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
		{

		}
	} // SecondRunComponent
} // norlebex.Sanierung.Kredite
