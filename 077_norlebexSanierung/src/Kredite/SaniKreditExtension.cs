/*
 * Registers the restructuring credit extension. It adds three document members: the restructuring
 * credit inventory, a cached combined credit inventory and an equity modification. At
 * configuration check it refuses to run alongside the FNav extension. On load it adds "Sim" and
 * "Plan" template modifiers, built from the non-dispo bank liabilities in the current document
 * information, and then passes that document to NonDispoKredite.
 */
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Fluctuation;
using Evdavik.Framework.Simulation;
// using Evdavik.GlobalRes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Properties;
// using Evdavik.UI;
using Evdavik.AppComposition.Markup;
using Evdavik.AppComposition.Modules;
using System;
using System.Linq;

namespace norlebex.Sanierung.Kredite
{
	public static class SK
	{
		/// <summary>
		/// The same key names the credit-list attribute on the extension, and SecondRunComponent
		/// reads the inventory back under it.
		/// </summary>
		public static DocMbr<KreditSpiegel.Kreditinventar> SaniKredite = "NORLEBEX.SaniKredite";
	}

	[Extension("SaniKredite", "Sanierung Simulation und Kredite")]
	[KreditSpiegel.Kreditspiegel("NORLEBEX.SaniKredite", "Sanierungs-Kreditspiegel")]
	public class SaniKreditExtension : Extension
	{
		public SaniKreditExtension()
		{
			AddSpecification(SK.SaniKredite.DefaultSpecification("sanikreditinventar"));
			// The combined inventory is registered as a computed member under
			// "NORLEBEX.KombiKredite", the key that SaniNormalizerComponent and SecondRunComponent
			// cast to Kreditinventar.
			AddSpecification(new CachedComputedMemberSpecification<KreditSpiegel.Kreditinventar, KombiKreditinventarMember>("NORLEBEX.KombiKredite"));
			AddSpecification(new CachedComputedMemberSpecification<IPeriodModification, EKModifikationMember>(norlebex.UWert.VC.EKMODIFIKATION));
			m_DisplayName = "Sanierungskredite (Ergänzung zu Sanierung + Kreditspiegel)";
		}

		//------------------------------------------------------------

		public override void CheckInitialConfig()
		{
			base.CheckInitialConfig();

			// Throws when an extension named "FNav" is listed in the loaded module catalogue, so
			// the two cannot run together.
			if (Central.Instance.Get<ILoadedModules>(AppSetup.LoadedModules).GetKatalog("Extension").ContainsKey("FNav"))
				throw new InvalidOperationException("Sanierung und Finanznavigator kann nicht gleichzeitig geladen werden");
		}

		//------------------------------------------------------------

		public override void OnLoad()
		{
			base.OnLoad();

			//Load the components we need to simulate with

			OnTemplateInitialize(Central.Instance.Get<ITemplateModifierSet>(TemplateModifierSet.DefaultInstance));
			NonDispoKredite.SetCurrentDocument(Central.Instance.Get<IDocumentInformation>(Evdavik.Documents.Only.CurrentDocumentInformation));
		}

		//------------------------------------------------------------

		protected void OnTemplateInitialize(ITemplateModifierSet tms)
		{
			// Each template name gets the modifiers built from the matching "Sim" or "Plan"
			// section of the JAConfigN data.
			tms.Add("Sim", NonDispoKredite.InitNonDispoBankverbindlichkeiten(
				Central.Instance.Get<IDocumentInformation>(Evdavik.Documents.Only.CurrentDocumentInformation), ((teldarel.MJPlanung.JAConfigN)teldarel.MJPlanung.JAConfig.Instance).Daten["Sim"]).ToArray());
			tms.Add("Plan", NonDispoKredite.InitNonDispoBankverbindlichkeiten(
				Central.Instance.Get<IDocumentInformation>(Evdavik.Documents.Only.CurrentDocumentInformation), ((teldarel.MJPlanung.JAConfigN)teldarel.MJPlanung.JAConfig.Instance).Daten["Plan"]).ToArray());
		}
	} // class SaniKreditExtension
} // namespace norlebex.Sanierung.Kredite
