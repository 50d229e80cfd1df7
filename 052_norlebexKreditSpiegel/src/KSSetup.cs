/*
 * Builds ready-made credits and the instruments that can be attached to them, and lists them as
 * menu entries. Each credit factory returns a new BaseKredit with a fixed array of KreditPhase
 * objects and a name from the translator. The instrument factories take the target credit, which
 * none of them reads, so that their signature fits MenuInstrument.InstrumentCreateFunction.
 * CreateKreditMenu and CreateInstrumenteMenu test a flags argument bit by bit and pair a
 * translated title with the matching factory as a delegate; MenuKredite and MenuKreditInstrumente
 * then turn these pairs into context menus. Dispokennzahlen reads the overdraft figures from the
 * central catalog.
 */
using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.Basics;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// The attribute's first argument is the same string that the mykatalog key below uses, and its
	/// type argument is the type that Dispokennzahlen reads.
	/// </summary>
	[ConfigFile("NORLEBEX.Dispo", "Dispokennzahlen", typeof(DispoKennzahlen))]
	public class KSSetup
	{
        /// <summary>
        /// This key is created once per process, and every Dispokennzahlen call reuses it.
        /// </summary>
        private static readonly Key<Cat, DispoKennzahlen> mykatalog = new Key<Cat, DispoKennzahlen>("NORLEBEX.Dispo");

		/// <summary>
		/// An ABS credit has exactly one phase, so no closing phase follows.
		/// </summary>
		public static BaseKredit CreateABS()
		{
			var phasen = new KreditPhase[1]{new PhaseABS()};
			var result = new BaseKredit(){Phasen = phasen};
			result.bezeichnung = Central.Instance.Translator()["VC.ABS"];
			return result;
		}

		public static BaseKredit CreateAnleihe()
		{
			// The phases stay in the order written, so PhaseSchluss follows PhaseAnleihe.
			var phasen = new KreditPhase[2]{new PhaseAnleihe(), new PhaseSchluss()};
			var result = new BaseKredit(){Phasen = phasen};
			result.bezeichnung = Central.Instance.Translator()["VC.Anleihe"];
			return result;
		}

		public static BaseKredit CreateAnnuitaet()
		{
			KreditPhase[] phasen = new KreditPhase[1]{new PhaseAnnuitaet()};
			var result = new BaseKredit(){Phasen = phasen};
			result.bezeichnung = Central.Instance.Translator()["VC.Annuität"];
			return result;
		}

		public static BaseKredit CreateAnnuitaetEnde()
		{
			// This is the same leading PhaseTilgungsfrei and trailing PhaseSchluss as
			// CreateTilgung, with PhaseAnnuitaetEnde as the middle phase.
			KreditPhase[] phasen = new KreditPhase[3]{new PhaseTilgungsfrei(), new PhaseAnnuitaetEnde(), new PhaseSchluss()};
			var result = new BaseKredit(){Phasen = phasen};
			result.bezeichnung = Central.Instance.Translator()["VC.AnnuitätEnde"];
			return result;
		}

		public static BaseKredit CreateDispo()
		{
			// The array size comes from the initializer, so this is a one-phase credit like
			// CreateABS.
			var phasen = new KreditPhase[] { new PhaseDispo() };
			var result = new BaseKredit() { Phasen = phasen };
			result.bezeichnung = Central.Instance.Translator()["VC.Kontokorrent"]; 
			return result;
		}

		public static BaseKredit CreateEndKredit()
		{
			// This has no repayment phase, only a repayment-free phase and then the closing phase.
			KreditPhase[] phasen = new KreditPhase[2]{new PhaseTilgungsfrei(), new PhaseSchluss()};
			var result = new BaseKredit(){Phasen = phasen};
			result.bezeichnung = Central.Instance.Translator()["VC.Endfaellig"];
			return result;
		}

		/// <summary>
		/// Each flag is tested on its own, so the entries follow the order of these if blocks and
		/// not the order of the flag values. For example, kt = Swap | ZinsCap gives ZinsCap first
		/// and Swap second. If kt is zero, the result is an empty array. This method never adds
		/// null entries, although the menu classes turn null into a separator.
		/// </summary>
		public static MenuInstrument[] CreateInstrumenteMenu(InstrumentTyp kt)
		{
			var list = new System.Collections.Generic.List<MenuInstrument>();

			ILocalizeString trans = Central.Instance.Translator();
			
			if((kt & InstrumentTyp.ZinsCollar) != 0) {
				list.Add(new MenuInstrument(trans["VC.ZinsCollar"], new MenuInstrument.InstrumentCreateFunction(CreateZinsCollar)));
			}
			
			
			if((kt & InstrumentTyp.ZinsCap) != 0) {
				list.Add(new MenuInstrument(trans["VC.ZinsCap"], new MenuInstrument.InstrumentCreateFunction(CreateZinsCap)));
			}
			
			if((kt & InstrumentTyp.ZinsFloor) != 0) {
				list.Add(new MenuInstrument(trans["VC.ZinsFloor"], new MenuInstrument.InstrumentCreateFunction(CreateZinsFloor)));
			}
			
			if((kt & InstrumentTyp.Swap) != 0) {
				list.Add(new MenuInstrument(trans["VC.Swap"], new MenuInstrument.InstrumentCreateFunction(CreateSwap)));
			}
			
			if((kt & InstrumentTyp.Swaption) != 0) {
				list.Add(new MenuInstrument(trans["VC.Swaption"], new MenuInstrument.InstrumentCreateFunction(CreateSwaption)));
			}
			
			if((kt & InstrumentTyp.Loeschung) != 0) {
				// The Loeschung flag uses the variant with Mixe = Mix.Regulaer and Final = true.
				// The Sonderzahlung flag further down gets a plain KreditLoeschung.
				list.Add(new MenuInstrument(trans["VC.KreditLoeschung"], new MenuInstrument.InstrumentCreateFunction(CreateKreditloeschungRatNav)));
			}
			
			if((kt & InstrumentTyp.Tilgungsaussetzung) != 0) {
				list.Add(new MenuInstrument(trans["VC.Tilgungsaussetzung"], new MenuInstrument.InstrumentCreateFunction(CreateTilgungsaussetzung)));
			}
			
			if((kt & InstrumentTyp.Zinsaenderung) != 0) {
				list.Add(new MenuInstrument(trans["VC.Zinssatzänderung"], new MenuInstrument.InstrumentCreateFunction(CreateInstrumentKreditzins)));
			}
			
			if((kt & InstrumentTyp.Sonderzahlung) != 0) {
				list.Add(new MenuInstrument(trans["VC.Sonderzahlung/Schuldverzicht"], new MenuInstrument.InstrumentCreateFunction(CreateKreditloeschung)));
			}
			return list.ToArray();
		}

		public static BaseInstrument CreateInstrumentKreditzins(BaseKredit kredit)
		{
			return new InstrumentKreditzins(){Zins = new norlebex.Risikofaktor.ZinsDefinition(0.01)};
		}

		public static BaseInstrument CreateKreditloeschung(BaseKredit kredit)
		{
			return new KreditLoeschung();
		}

		public static BaseInstrument CreateKreditloeschungRatNav(BaseKredit kredit)
		{
			return new KreditLoeschung(){ Mixe = Mix.Regulaer, Final = true };
		}

		/// <summary>
		/// This works like CreateInstrumenteMenu: an independent bit test per flag, a fixed order
		/// of entries, and an empty array for zero. The delegates here take no argument.
		/// </summary>
		public static MenuKredit[] CreateKreditMenu(KreditTyp kt)
		{
			var list = new System.Collections.Generic.List<MenuKredit>();

			var trans = Central.Instance.Translator();

			if((kt & KreditTyp.Annuitaet) != 0) {
				list.Add(new MenuKredit(trans["VC.AnnuitaetenKredit"], new MenuKredit.KreditCreateFunction(CreateAnnuitaet)));
			}
			
			
			if((kt & KreditTyp.AnnuitaetEnde) != 0) {
				list.Add(new MenuKredit(trans["VC.AnnuitaetenKreditEnde"], new MenuKredit.KreditCreateFunction(CreateAnnuitaetEnde)));
			}
			
			if((kt & KreditTyp.Tilgung) != 0) {
				list.Add(new MenuKredit(trans["VC.TilgungsKredit"], new MenuKredit.KreditCreateFunction(CreateTilgung)));
			}
			
			if((kt & KreditTyp.Kontokorrent) != 0) {
				list.Add(new MenuKredit(trans["VC.KontokorrentKredit"], new MenuKredit.KreditCreateFunction(CreateDispo)));
			}
			
			if((kt & KreditTyp.manuell) != 0) {
				list.Add(new MenuKredit(trans["VC.ManuellerKredit"], new MenuKredit.KreditCreateFunction(CreateManuellKredit)));
			}
			
			if((kt & KreditTyp.endfaellig) != 0) {
				list.Add(new MenuKredit(trans["VC.EndfälligerKredit"], new MenuKredit.KreditCreateFunction(CreateEndKredit)));
			}
			
			if((kt & KreditTyp.mezzanine) != 0) {
				list.Add(new MenuKredit(trans["VC.Mezzanine"], new MenuKredit.KreditCreateFunction(CreateMezzanine)));
			}
			
			if((kt & KreditTyp.anleihe) != 0) {
				list.Add(new MenuKredit(trans["VC.Anleihe"], new MenuKredit.KreditCreateFunction(CreateAnleihe)));
			}
			
			if((kt & KreditTyp.abs) != 0) {
				list.Add(new MenuKredit(trans["VC.ABS(Forderungsverkauf)"], new MenuKredit.KreditCreateFunction(CreateABS)));
			}
			
			return list.ToArray();
		}

		/// <summary>
		/// This is the only credit whose last phase is a PhaseTilgungManuell instead of a
		/// PhaseSchluss or a single-phase type.
		/// </summary>
		public static BaseKredit CreateManuellKredit()
		{
			var phasen = new KreditPhase[2]{new PhaseTilgungsfrei(), new PhaseTilgungManuell()};
			var result = new BaseKredit(){Phasen = phasen};
			result.bezeichnung = Central.Instance.Translator()["VC.Manuell"];
			return result;
		}

		public static BaseKredit CreateMezzanine()
		{
			// Phasen is assigned after construction rather than in an initializer, and the result
			// is the same as in the other factories.
			var result = new BaseKredit();
			result.Phasen = new KreditPhase[1]{new PhaseMezzanine()};
			result.bezeichnung = Central.Instance.Translator()["VC.Mezzanine"];
			return result;
		}

		public static BaseInstrument CreateSwap(BaseKredit kredit)
		{
			return new Swap();
		}

		public static BaseInstrument CreateSwaption(BaseKredit kredit)
		{
			return new Swaption();
		}

		public static BaseKredit CreateTilgung()
		{
			KreditPhase[] phasen = new KreditPhase[3]{new PhaseTilgungsfrei(), new PhaseTilgung(), new PhaseSchluss()};
			var result = new BaseKredit(){Phasen = phasen};
			result.bezeichnung = Central.Instance.Translator()["VC.Tilgung"];
			return result;
		}

		public static BaseInstrument CreateTilgungsaussetzung(BaseKredit kredit)
		{
			return new Tilgungsaussetzung();
		}

		/// <summary>
		/// A cap is a ZinsCollar with Untergrenze set to double.MinValue, so no rate can fall below
		/// the lower bound, and Obergrenze keeps whatever value the constructor gives it.
		/// </summary>
		public static BaseInstrument CreateZinsCap(BaseKredit kredit)
		{
			var result = new ZinsCollar();
			result.Untergrenze = double.MinValue;
			return result;
		}

		public static BaseInstrument CreateZinsCollar(BaseKredit kredit)
		{
			return new ZinsCollar();
		}

		/// <summary>
		/// A floor mirrors the cap: Obergrenze is set to double.MaxValue and Untergrenze keeps its
		/// constructor value.
		/// </summary>
		public static BaseInstrument CreateZinsFloor(BaseKredit kredit)
		{
			var result = new ZinsCollar();
			result.Obergrenze = double.MaxValue;
			return result;
		}

		/// <summary>
		/// Looked up in the catalog on every call, under the "NORLEBEX.Dispo" key.
		/// </summary>
		public static DispoKennzahlen Dispokennzahlen()
		{
			// Nothing is cached here, so a changed catalog entry shows up on the next call.
			return Central.Instance.Catalog().Get<DispoKennzahlen>(mykatalog);
		}
	} // KSSetup
}
