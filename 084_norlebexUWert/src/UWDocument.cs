/*
 * Gathers what a company-valuation calculation reads from one document: actual and planned annual
 * statements, growth and valuation parameters, measures, simulation findings and the latest actual
 * debt and equity figures. The constructor copies both statement sequences into non-empty arrays
 * and resolves three property accessors from the global actuals template. Per-alternative
 * simulation results are cached lazily and the cache is rebuilt whenever the document's findings
 * change. WACC values are computed on demand from the valuation and growth parameters, and
 * WACCInfo also collects translated warnings about inputs that make the result unusable.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Algebra.Collections;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;

using norlebex.Massnahmen;
// using norlebex.UProfil;
// using norlebex.UProfil.Dynamic;

using teldarel.data;
using teldarel.MJPlanung;

namespace norlebex.UWert{
	public class UWDocument{
		protected readonly IDocument m_doc;
		protected readonly FastWrap<norlebex.Massnahmen.Massnahmeinventar> m_massnahmen; // Ereignisse
		protected readonly SafeWrap<UnternehmenswertParameter> m_uwParameter;

		protected readonly SafeWrap<WachstumsParameter> m_wachstum; // Wachstumsparameter

		private IJahresabschluesse m_ist; // Sequence der letzten J
		private SafeWrap<INumberConvertible<double>> m_currency;
		private SafeWrap<PlanParameter> m_planparameter; 
		private IJahresabschluesse m_planungen;
		private SafeWrap <Findings> m_findings;
		private SafeWrap<ACParam> m_acparam;
		private readonly IPropertyAccessor<double> acc_nettobankverbindlichkeiten;
		private readonly IPropertyAccessor<double> acc_pensionsrueckstellungen;
		public readonly IPropertyAccessor<double> acc_eigenkapital;
		/// <summary>
		/// Cache indexed by alternative number, sized to the findings' MaxAlternatives; null while
		/// the document has no findings.
		/// </summary>
		private SimResultAlternative[] resultsperalternative;
		public UWDocument(IDocument doc){
			m_doc=doc;
			m_ist=new SimpleJahresabschluesse (doc.IstJahresabschluesse ().ToArray ());
			m_planungen=new SimpleJahresabschluesse (m_doc.PlanJahresabschluesse ().ToArray ());
			m_wachstum = VC.WACHSTUM.Wrap(doc);
			m_uwParameter = VC.UWPARAMETER.Wrap(m_doc);
			m_massnahmen = norlebex.Massnahmen.MN.MASSNAHMEN.WrapIfPresent(m_doc);
			m_findings = SimResult.Findings.Wrap(m_doc);
			// The handler is registered before the first call so that every later change of the
			// findings also resets the cache; the direct call fills it for the current findings.
			m_doc.Member[SimResult.Findings.ID].DataObjectChanged+=UpdateSimResults;
			UpdateSimResults(null);
			ProviderTemplate isttemplate = Central.Instance.GlobalTemplates().isttemplate;
			acc_nettobankverbindlichkeiten = isttemplate.SafeAccessorOf<double> ("nettobankverbindlichkeiten");
			acc_pensionsrueckstellungen = isttemplate.SafeAccessorOf<double> ("pensionsrueckstellungen");
			acc_eigenkapital = isttemplate.SafeAccessorOf<double> ("eigenkapital");
		}

		/// <summary>
		/// A non-null nbvoverride in the valuation parameters replaces the value read from the last
		/// actual statement.
		/// </summary>
		public double ist_nettobankverbindlichkeiten {
			get { 
				var over=m_uwParameter.Content.nbvoverride;
				return (over==null? acc_nettobankverbindlichkeiten [m_ist.letzter ()] : (double)over);
			}
		}
		public double ist_pensionsrueckstellungen {
			get { 
				var over=m_uwParameter.Content.pensionsrueckstellungenoverride;
				return (over==null? acc_pensionsrueckstellungen [m_ist.letzter ()] : (double)over);
			}
		}
		public double ist_eigenkapital => acc_eigenkapital [m_ist.letzter ()];

		/// <summary>
		/// Allocates a fresh empty array, so every result cached for the previous findings is
		/// discarded and is rebuilt on next access.
		/// </summary>
		private void UpdateSimResults (IDocumentMember sender) {
			if (m_findings.Content != null)
				resultsperalternative = new SimResultAlternative [m_findings.Content.MaxAlternatives];
			else
				resultsperalternative=null;
		}


		#region Public 
		/// <summary>
		/// Without findings, or with zero alternatives, each call returns a new uncached result
		/// with null findings. Otherwise the result is created once per alternative and reused; an
		/// index at or beyond MaxAlternatives throws.
		/// </summary>
		public SimResultAlternative SimResultAlternative (int Alternative) {
			if (resultsperalternative == null || !resultsperalternative.Any())
				return new SimResultAlternative (null, Alternative, new Lengths (this, -1)); // Dummy-Sim finden, Länge der Phasen ist potenziell falsch!
			if (resultsperalternative [Alternative] == null)
				resultsperalternative [Alternative] = new SimResultAlternative (Sim, Alternative, new Lengths (this, -1));
			return resultsperalternative [Alternative];
		}

		/// <summary>
		/// Alternative 0 is the plain plan sequence. Any other alternative starts from a fresh
		/// sequence and applies the registered measure list, with the mix chosen by the alternative
		/// index. If no list is registered, the unmodified sequence is returned.
		/// </summary>
		public JASequence CreatePlanErwartungswerte (int alternative) {
			if (alternative == 0) // Reguläre Planung
				return new JASequence (m_planungen);
			JASequence erg=new JASequenceAlternativeManager("PlanEW", m_planungen, 0, null).Sequence;
			ModificationList ml = Modification.Register.Get (Massnahmen.MN.AlleMassnahmen, m_doc);
			if (ml != null) {
				ModificationContext ctx = new ModificationContext {Alternative = alternative};
				ctx.Set(ML.Mix, MMix.FromIndex(alternative));
				ml.Label = Central.Instance.Translator()["AlleMassnahmen"];
				ml.Apply (erg, ctx);
			}
			return erg;
		}
		public MehrjahresFinanzrating Finanzkennzahlen ()
		{
			return new MehrjahresFinanzrating (GewichteFinanzrating.CurrentInstance, m_ist.letzter (),FinanzratingFunction.rconstants.fkr ());
		}
		/// <summary>
		/// Builds a WACC calculator for the simulation of alternative alt and evaluates it for the
		/// given year and statement; ohnePlanung is passed on to the risk quantities.
		/// </summary>
		public double WACC (Jahresabschluss j, bool ohnePlanung, int year=0, int alt=0) {
			return norlebex.UWert.WACC.CreateWACC(this, MassnahmeSimulation.Create (this, alt), UWParameter, m_wachstum.Content, m_planungen.Length).wacc(new WACCParamPerYear(new Risikomengen(this, SimResultAlternative(alt), ohnePlanung), year,j));
		}

		// in the case of missing simulation the WACC will be invalid
		// the warning is generated in this fashion
		public double WACCInfo (ref WACCInfoStruct w, Risikomengen ekb) {
			// Two warning cases: a risk-adjusted WACC whose multi-year risk quantity for year 0 is
			// NaN (no simulation yet), and a market-based WACC with a debt interest rate of
			// exactly zero.
			List<string> content = new List<string>();
            if ((UWParameter.WACCTyp == WACCTyp.risikoadjustiert) && double.IsNaN(ekb.MehrjahresRisikomenge(0)))
				content.Add(Central.Instance.Translator()["VC.RisikoadjustiertErfordertVorherigeSimulation"]);
			if ((UWParameter.WACCTyp == WACCTyp.marktbasiert) && (UWParameter.fremdkapitalzins == 0.0))
				content.Add(Central.Instance.Translator()["VC.Fremdkapitalzins=0"]);
			// With no warnings the comment becomes an empty string rather than staying null; the
			// WACC is still computed and returned in both cases.
			w.comment = string.Join("\r\n", content.ToArray());
			return norlebex.UWert.WACC.CreateWACC (this, w.alt, UWParameter, m_wachstum.Content, m_planungen.Length).wacc(new WACCParamPerYear(ekb, w.year, w.j));
		}

		public string WACCTypeText () {
			var translator = Central.Instance.Translator ();
			if (UWParameter.WACCTyp == WACCTyp.marktbasiert) return translator["VC.(zuMarktwerten)"];
			if (UWParameter.WACCTyp == WACCTyp.bilanzsumme) return translator["VC.(zuBilanzwerten)"];
			if (UWParameter.WACCTyp == WACCTyp.risikoadjustiert) return translator["VC.(risikoadjustiert)"];
			if (UWParameter.WACCTyp == WACCTyp.zielkapitalstruktur) return translator["VC.(nachZielkapitalstruktur)"];
			return string.Empty;
		}
		#endregion

		#region Public (virtual)

		public IAlternativeLabel AlternativeNames {
			get { return AlternativeNamingDefault.Instance(m_doc); }
		}

		public INumberConvertible<double> Currency {
			get {
				// The currency, plan parameters and AC parameters are wrapped on first access
				// only, not in the constructor.
				if (m_currency == null) m_currency = Allg.CURRENCY.Wrap(m_doc);
				return m_currency.Content;
			}
		}
		#endregion

		#region public Felder

		/// <summary>
		/// The terminal-value period follows the planned years and phase 1: with 3 planned
		/// statements and a phase 1 length of 5, TVPeriod is 8.
		/// </summary>
		public int TVPeriod => Planungen.Length + Wachstum.LaengePhase1;
		public IDocument doc { get { return m_doc; } }
		
		public IJahresabschluesse Jahresabschluesse { get { return m_ist; } }
		
		public Massnahmeinventar Massnahmeinventar {
			get { return m_massnahmen==null? null :m_massnahmen.Content; }
		}
		public PlanParameter Planparameter {
			get {
				if (m_planparameter == null) m_planparameter = JA.PLANPARAMETER.Wrap(m_doc);
				return m_planparameter.Content;
			}
		}
		
		public IJahresabschluesse Planungen { get { return m_planungen; } }
		
		public Findings Sim { get { return m_findings.Content; } }
		public ACParam ACParam { get => (m_acparam??(m_acparam=SimResult.AC.Wrap(m_doc))).Content; }

		public UnternehmenswertParameter UWParameter { get { return m_uwParameter.Content; } }
		
		public WachstumsParameter Wachstum { get { return m_wachstum.Content; } }

		/// <summary>
		/// comment stays null until WACCInfo writes the joined warnings into it.
		/// </summary>
		public struct WACCInfoStruct {
			public Jahresabschluss j;
			public string comment;
			public int year;
			public int alt;
			public WACCInfoStruct (Jahresabschluss j, int year = 0, int alt = 0) {
				this.j = j;
				this.year = year;
				this.alt = alt;
				this.comment = null;
			}
		}
		#endregion
	}
	/// <summary>
	/// Read-only view over an array of annual statements that always holds at least one element.
	/// </summary>
	public class SimpleJahresabschluesse : IJahresabschluesse{
		private readonly Jahresabschluss[] array;
		public SimpleJahresabschluesse(Jahresabschluss[]list){
			this.array=list??throw new ArgumentNullException ("SimpleJahresabschluesse.list");
			// Rejecting an empty array keeps erster and letzter from failing, since both index the
			// array directly.
			if (array.Length==0)
				throw new InvalidOperationException ();
		}
		public Jahresabschluss erster () => array[0];
		public IEnumerator<Jahresabschluss> GetEnumerator () => array.AsEnumerable ().GetEnumerator ();
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator ()  => array.GetEnumerator ();
		public Jahresabschluss letzter () => array[array.Length-1];
		public Jahresabschluss this [int index] => array [index];
		public int Length => array.Length;
		/// <summary>
		/// Returns the internal array itself, so changes to its elements are visible through this
		/// collection.
		/// </summary>
		public Jahresabschluss[] ToArray()=>array;
	}
}
