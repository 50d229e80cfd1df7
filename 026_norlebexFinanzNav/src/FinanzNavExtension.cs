/*
 * Plugs a financial navigator module into the host application. The extension class declares
 * document members and refuses to start when the SaniKredite extension is loaded. On load it
 * adjusts property templates and binds four import commands. Template setup reads the rating
 * catalog from the "RN.Rating" config file and the currency list from the risk-factor
 * configuration. A JARelation variant, a simulation component for a foreign-currency effect and an
 * options page complete the module.
 */
using System;
using System.Linq;
using Evdavik.Services;
// using Evdavik.Configuration;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Properties;
using norlebex.Risikofaktor;
using norlebex.Risiken;
using System.Linq.Expressions;
using teldarel;


namespace norlebex.FinanzNav
{
	using IKRatingKatalog = norlebex.FinanzNav.IKRating.IKRating;
	using IKRatingFunction = norlebex.FinanzNav.IKRating.IKRatingFunction;
	using KreditInventar = norlebex.KreditSpiegel.Kreditinventar;
	using norlebex.KreditSpiegel;
	using Evdavik.Infrastructure.Attributes;
	using Evdavik.AppComposition.Markup;
	// using Evdavik.ZZData;
	using Evdavik.AppComposition.Modules;
	using Evdavik.Sim;
	using teldarel.data;
	using teldarel.Aggr;
	using Evdavik.Algebra.Variables;
	using Evdavik.Aggr.Tools;
	using Evdavik.Infrastructure;
	using Evdavik.Commands;
	// using Evdavik.Flow;
	// using Evdavik.UI;
	using Evdavik.Compiler;
	using Evdavik.Documents;
	// using BuroCanvasExtension;
	using NavBase;
	// using ExcelImport;


	[Extension ("FNav", "Finanznavigator")]
	[ConfigFile ("RN.Rating", "Finanznavigator Rating", typeof (IKRatingKatalog))]
	[KreditspiegelAttribute ("RatNav.Kreditspiegel", "FNAV Optionaler Kreditspiegel")]
	public class FNExtension : Extension
	{
		public FNExtension ()
		{
			m_DisplayName = "Finanznavigator";

			// Registers the optional credit ledger as a document member of type KreditInventar
			// under "OptionKreditspiegel", using the same key as the KreditspiegelAttribute on the
			// class.
			AddSpecification (new MemberSpecification (
				"RatNav.Kreditspiegel",
				typeof (KreditInventar),
				"OptionKreditspiegel"));
			// AutoCreate is switched off for this string member, unlike the credit ledger above.
			AddSpecification (new MemberSpecification (
				"RatNav.RBranche",
				typeof (string),
				"RBranche") { AutoCreate = false });

		}

		public override void CheckInitialConfig ()
		{
			base.CheckInitialConfig ();
			// The base check runs first. This check then throws a translated message when an
			// extension named "SaniKredite" is in the loaded module catalog, so the two extensions
			// cannot be active together.
			if (Central.Instance.Get<ILoadedModules> (AppSetup.LoadedModules).GetKatalog ("Extension").ContainsKey ("SaniKredite"))
				throw new InvalidOperationException (Evdavik.Services._CentralServices.Translator (Evdavik.Central.Instance)["VC.SanierungUndFinanzNavNichtGleichzeitig"]);
		}


		/// <summary>
		/// Key for the rating catalog; its name matches the ConfigFile attribute on the class.
		/// </summary>
		static readonly Key<Cat, IKRatingKatalog> mykatalog = new Key<Cat, IKRatingKatalog> ("RN.Rating");

		public static IKRatingKatalog IKRating ()
		{
			// May return null when no rating catalog is loaded, which is why OnTemplateInitialize
			// tests the result.
			return Evdavik.Services._CentralServices.Catalog (Evdavik.Central.Instance).Get<IKRatingKatalog> (mykatalog);
		}
		public override void OnCurrentDocumentChange (Evdavik.Documents.IDocument doc)
		{
			// Forwards every current-document change to KreditPositionen.
			KreditPositionen.DoSetDocument (doc);
		}

		public override void OnLoad ()
		{
			base.OnLoad ();
			// Applies the template changes to the default modifier set taken from the central
			// registry.
			OnTemplateInitialize (Central.Instance.Get<Evdavik.Properties.ITemplateModifierSet> (Evdavik.Properties.TemplateModifierSet.DefaultInstance));
			CommandAgent agent = Central.Instance.Get<Evdavik.Commands.CommandAgent> (Program.CommandsKey);
			// Each import command gets its handler from IKImport.
			agent["IKImportIst"].Handler = IKImport.CmdImportIst;
			agent["IKImportPlan"].Handler = IKImport.CmdImportPlan;
			agent["IKImportRF"].Handler = IKImport.CmdImportRF;
			agent["IKImportKorr"].Handler = IKImport.CmdImportKorr;
		}

		protected void OnTemplateInitialize (Evdavik.Properties.ITemplateModifierSet tms)
		{
			var ikr = IKRating ();
			// The rating property is only installed when the "RN.Rating" configuration file is
			// loaded; otherwise IKRating() returns null and the rating fields are skipped. "Sim" gets
			// the initialized function below (a filtered overwrite would win over it). The rating is a
			// probability of default, shown in percent.
			if (ikr != null)
				tms.Add (x => x != "Parameter" && x != "Sim", new TemplateOverwrite (
						() => new PropertyDelegateTemplate (
							"Finanzrating",
							new PropertyDelegateTemplate.ExternalFunction (
								ikr.Rating), true).SetFormat ("percent")));
			// Credit positions are set up for all keywords except "Ist", "Parameter" and "Sim" (which
			// gets its own below: a filtered overwrite would win over them).
			KreditPositionen.InitializeTemplate (x => x != "Ist" && x != "Parameter" && x != "Sim", tms);
			// For "Sim", bank liabilities become a formula reading verbindlichkeitenBanken0. The
			// long-term and short-term bank liabilities and the non-disposable interest expense
			// become plain data properties.
			tms.Add (
				"Sim",
				new ITemplateModifier[]{
					new TemplateOverwrite (
						() => new PropertyFormulaTemplate<double> ("verbindlichkeitenBanken", "verbindlichkeitenBanken0")),
					new TemplateOverwrite (
						() => new PropertyDataTemplate<double> ("langfristigeBankverbindlichkeiten")),
					new TemplateOverwrite (
						() => new PropertyDataTemplate<double> ("kurzfristigeBankverbindlichkeiten")),
					new TemplateOverwrite (
						() => new PropertyDataTemplate<double> ("zinsaufwendungenNonDispo")),
				});
			if (ikr != null)
				tms
					.Add (
						"Sim",
						new ITemplateModifier[]{
  						new TemplateOverwrite (
		  					() => new PropertyInitializedFunctionTemplate ("Finanzrating",
							  (Evdavik.Properties.InitializedExternalFunction)
								  new IKRatingFunction (ikr))),
					});
			// Adds one stock property per configured currency. For example, a currency "USD"
			// yields "USDKapital", labelled "USD-Bestand", unitless, with a minimum of 0. These
			// properties are added for every keyword except "Parameter".
			var adds = norlebex.Risikofaktor.RFSetup.Configuration.waehrungen.Select (r => new TemplateAdd (
				() => { var p = new PropertyDataTemplate<double> (r + "Kapital");
					    p.SetLabel (r + "-Bestand").SetFormat("unitless");
					    AccessorAttributes.TrySetAttribute(p, "MinValue", "0");
						return p; }
			)).ToArray ();
			tms.Add (keyword => keyword != "Parameter", adds);
		}

	}

	/// <summary>
	/// Counts only bank loan balances as non-disposable external liabilities. The value, its
	/// formula text and the positions claimed in ClaimNDVE must all name the same two fields.
	/// </summary>
	public class FNOnlyDispoJARelation: JARelation
	{
		// Die Darlehenssaldos der Banken werden
		// als nicht disponibel behandelt.

		public override double NonDispoVerbindlichkeitenExtern(Jahresabschluss j)
		{
			return 
				j["langfristigeBankverbindlichkeiten"] +
				j["kurzfristigeBankverbindlichkeiten"];
		}

		public override string NonDispoVerbindlichkeitenExternFormula()
		{
			return "langfristigeBankverbindlichkeiten+kurzfristigeBankverbindlichkeiten";
		}

		/// <summary>
		/// Declares read access to both fields that the value above depends on.
		/// </summary>
		public override void ClaimNDVE(EffectedPositions ep)
		{
			ep.Add ("langfristigeBankverbindlichkeiten", op.Read);
			ep.Add ("kurzfristigeBankverbindlichkeiten", op.Read);
		}

		/// <summary>
		/// No further non-disposable liabilities or interest are counted, so both properties return
		/// zero.
		/// </summary>
		public override double NonDispoVerbindlichkeiten
		{
			get { return 0.0; }
		}

		public override double NonDispoZinsaufwand
		{
			get { return 0.0; }
		}
	}

	/// <summary>
	/// Builds the foreign-currency effect from the configured currencies and the threaded factor
	/// inventory in the simulation context. CreateComponent must run before CreateEffects, because
	/// CreateEffects adds that stored instance to the initial period.
	/// </summary>
	public class FremdwaehrungComponent : SimComponent
	{
		protected EffectFremdwaehrung ef;

		public override void CreateComponent(Evdavik.Sim.SimSetup setup)
		{
			ef = new EffectFremdwaehrung (
				RFSetup.Configuration.waehrungen,
				setup.Context.Get<IThreadedFaktoreninventar> 
					(RF.TFI));
		}

		public override void CreateEffects(SimSetup setup, Evdavik.Sim.AlternativePeriod ini)
		{
			ini.AddEffect(ef);
		}
	}

	[OptionsPage ("IKGrafik", "IK-Grafik")]
	public class IKGrafikPageDefinition: Evdavik.BasicApp.OptionsPageDefinition
	{
		public IKGrafikPageDefinition ()
			: base ("IKGrafik", "Grafik") { }

		/// <summary>
		/// Each call creates a new GrafikPage bound to the options form. The document argument is
		/// not used.
		/// </summary>
		public override UserControl CreatePage (IFormOptions form, IDocument doc)
		{
			return new GrafikPage (form);
		}
	}


}
