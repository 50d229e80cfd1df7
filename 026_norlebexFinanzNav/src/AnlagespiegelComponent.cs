/*
 * Builds one fixed-asset schedule effect per simulation alternative and hands the matching one to
 * each alternative period. CreateComponent reads the report and document context and builds entry
 * 0 from the inventory after updating it with the last annual statement. It then builds each
 * further alternative from its own clone of that inventory with that alternative's leasing
 * applied. CreateEffects relies on CreateComponent having run, because it indexes the list by the
 * period's alternative number.
 */
using System.Collections.Generic;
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
using Evdavik.Documents;
// using Evdavik.Docs;
using Evdavik.Properties;
using norlebex.Massnahmen;
using teldarel.MJPlanung;
using teldarel.data;
// (unused) using rangeproperties = Evdavik.Utilities.Range;
using norlebex.Anlagespiegel;


namespace norlebex.FinanzNav
{
	public class AnlagespiegelComponent : SimComponent
	{
		protected List<EffectAnlagespiegel> anlagen;

		public override void CreateComponent(SimSetup setup)
		{
			IRDoc docs = setup.Context.Get<IRDoc>(Ctx.RDoc);
			AnlageDoc doc = new AnlageDoc(setup.Context.Get<IDocument>(Ctx.Document));

			anlagen = new List<EffectAnlagespiegel>();

			// The same index goes to Intervalle, LeasingWirkungen and UmsatzunabhaengigeAnlagen,
			// so these calls must stay in step.
			int idx = 5;
			AnlageIntervalle intervalle = doc.Intervalle(idx);
			// The update runs before the loop, so every clone taken below already carries the last
			// annual statement.
			doc.anlageinventar.UpdateGeneric(docs.Jahresabschluesse.letzter());
			anlagen.Add(new EffectAnlagespiegel(intervalle,
			                                     doc.anlageinventar.UmsatzabhaengigeAnlagen(),
			                                     doc.anlageinventar.UmsatzunabhaengigeAnlagen(idx, intervalle, null)));

			// Starting at 1 keeps list position equal to alternative number; alternative 0 gets no
			// leasing (null above), so MaxAlternatives 6 yields 6 entries.
			for (int i = 1; i < setup.MaxAlternatives; i++)
			{
				var aa = doc.anlageinventar.Clone();
				LeasingWirkungen lwn = new LeasingWirkungen(idx);
				aa.ApplyLeasing(teldarel.data.MMix.FromIndex(i), lwn, intervalle, doc.Planungen.ItemArray);
				anlagen.Add(new EffectAnlagespiegel(intervalle,
				                                     aa.UmsatzabhaengigeAnlagen(),
				                                     aa.UmsatzunabhaengigeAnlagen(idx, intervalle, lwn)));

			}
		}

		public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
		{
			// Fails with an out-of-range index if the period's alternative is not below the number
			// of entries built.
			ini.AddEffect(anlagen[ini.Alternative]);
		}
	}
}
