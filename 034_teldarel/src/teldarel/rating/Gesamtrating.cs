/*
 * Wires the overall rating into a document: one extension registers a cached rating member, a
 * computed cockpit result and impact data, and another registers the tuning and future-potential
 * members that the rating data reads. The RatingData subclasses adapt a document to BaseRatingData
 * and differ in which financial rating, future-potential weights and PoD they supply. The cockpit
 * report builds ten render elements in its constructor and fills them by position in SetData, so
 * the order of the Add calls and the indices used in SetData must stay in step. The options pages
 * open editors on the document's tuning and weight members.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Render;
// using Evdavik.Summary;
// using Evdavik.Structure;
using Evdavik.Aggr;
using Evdavik.Services;
using Evdavik.Elements.Table;
// using Elements.Chart;
using Evdavik.Documents;
using teldarel.data;
using norlebex.gesamtrating;
using static teldarel.MJPlanung.FinanzratingFunction;
using static norlebex.gesamtrating.Gesamtrating;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BasicApp;
using norlebex.gesamtrating.UniversalImpact;
using norlebex.Risiken;
using norlebex.BankBranche;
using teldarel.rating.RatingCockpit;

namespace teldarel.rating {
	[GesamtRating("GesamtRating","Gesamtrating Standard")]
	[ExtensionAttribute("GesamtratingCockpit","Gesamtrating Cockpit Standard")]
	public class GesamtRatingExtension: Extension {
		/// <summary>
		/// The "TELDAREL.RatingCockpit" member is cached and computed by GesamtRatingMember, while
		/// "RatingCockpit" is computed on demand by RatingCockpitComputation.
		/// </summary>
		public GesamtRatingExtension() {
			m_DisplayName="RIKO Gesamtrating";
			AddSpecification(new CachedComputedMemberSpecification<BaseRatingData,GesamtRatingMember>("TELDAREL.RatingCockpit"));
			AddSpecification(new ComputedMemberSpecification<RatingCockpitResult>("RatingCockpit",RatingCockpitComputation,true));
			AddSpecification(GR.ImpactData.DefaultSpecification("ImpactData"));

			// Adds a label factory that builds a namer from each document's impact data, the owner
			// and the document currency.
			Central.Instance.Get(ResultLabelRegistry.Key).Add((doc,owner)=>(new GefährdungsWktNamer(doc.Get(GR.ImpactData),owner,doc.Currency())),false);
		}

		/// <summary>
		/// Rejects a template without bank rating, industry rating or success potentials, since
		/// RatingData and RatingCockpitComputation read all three members.
		/// </summary>
		public override void CheckInitialConfig() {
			base.CheckInitialConfig();
			if (!DocTemplate.HasMember(UP.Bank.Name))
				throw new System.InvalidOperationException("Gesamtrating erfordert Bankenrating");
			if (!DocTemplate.HasMember(UP.Branche.Name))
				throw new System.InvalidOperationException("Gesamtrating erfordert Branchenrating");
			if (!DocTemplate.HasMember(UP.EP.Name))
				throw new System.InvalidOperationException("Gesamtrating erfordert Erfolgspotentiale");
		}

		/// <summary>
		/// Uses a fresh RatingDataCockpit rather than the cached member, so this PoD is not blended
		/// with simulation findings; success-potential and financial figures come straight from the
		/// document.
		/// </summary>
		public RatingCockpitResult RatingCockpitComputation(IDocument doc) {
			RatingDataCockpit rd=new RatingDataCockpit(doc,BaseGesamtRating.CreateGesamtRating());
			RatingCockpitResult rcr=new RatingCockpitResult { 
					Banken=new RatingResult { ID="Banken", Rating=rd.bankbeziehung },
					Branchen=new RatingResult { ID="Branche", Rating=rd.branchen },
					Risiken=new RatingResult{ID="Risiken",Rating=rd.Risiko15}
				};

			teldarel.data.erfolgspotentiale.Erfolgspotential ep=doc.Get(UP.EP);
			// Gives one result per perspective, keyed by its nr and rated with the QC definition
			// and the document's own EP weights.
			RatingResult[] rpers=ep.perspektiven.Select(x=>new RatingResult {
				ID=x.nr, /*teldarel.data.erfolgspotentiale.Perspektive*/
				Rating=x.PerspektivenRating(norlebex.EP.EPExtension.QCDefinition,ep.EPGewichte)
			}).ToArray();

			rcr.Erfolgspotentiale=new EPResult { 
				ID="Erfolgspotentiale",
				Rating=ep.GesamtratingErfolgspotentiale(),
				Perspektive=rpers
			};

			teldarel.data.MehrjahresFinanzrating rr=rd.Finanzrating();
			// For each assessed key figure, keeps its value together with the arrow angle and
			// traffic-light state derived from that assessment.
			FRKennzahl[] fs=rr.Bewertungen().Select(
							rb=>new FRKennzahl {
								Kennzahl=rb.Kennzahl.member, /*teldarel.data.Kennzahl*/
								Wert=rb.Value,
								Angle=MehrjahresFinanzrating.Pfeil(rb),
								Light=MehrjahresFinanzrating.Ampel(rb)
							}
						).ToArray();
			rcr.Finanzrating=new FRResult {
				ID="Finanzrating",
				Rating=(float)rr.Rating(),
				Kennzahl=fs
			};
			return rcr;
		}
	}

	/// <summary>
	/// SetDocument must be called before Compute, or m_doc is still null; Compute returns
	/// simulation data, so the cached value carries the blended PoD.
	/// </summary>
	public class GesamtRatingMember: IComputedMember<BaseRatingData> {
		protected IDocument m_doc;

		BaseRatingData IComputedMember<BaseRatingData>.Compute() {
			return new RatingDataCockpitSimulation(m_doc,BaseGesamtRating.CreateGesamtRating());
		}

		void IComputedMember<BaseRatingData>.SetDocument(IDocument doc) {
			m_doc=doc;
		}
	}

	[OptionsPage("GesamtRatingExpert","Gesamtrating Experten")]
	public class GesamtratingPageDefinition: OptionsPageDefinition {
		public GesamtratingPageDefinition(): base("GesamtRatingExpert","Gesamtrating") {

		}

		public override UserControl CreatePage(IFormOptions form,IDocument doc) {
			return new GesamtratingExpertPage((FormOptions)form);
		}
	}
	
	[ReportAttribute("RatingCockpit","Rating-Cockpit")]
	public class RatingCockpitReport: Paragraph {
		public RatingCockpitReport() : base() {
			// Title label that always starts on a new page.
			RenderInfo h1=new norlebex.Risiken.LabelRenderNoCopy(TableStyles.Title) {ForcePageBreakBefore=true};

			TableCell tcTeiltitel=new TableCell();
			tcTeiltitel.CopyProperties(TableStyles.Regular);
			tcTeiltitel.align=ContentAlignment.MiddleCenter;

			TableCell tcTeiltext=new TableCell();
			tcTeiltext.CopyProperties(TableStyles.Regular);
			tcTeiltext.bold=false;
			tcTeiltext.fontsize=tcTeiltext.fontsize-1;
			tcTeiltext.align=ContentAlignment.MiddleCenter;
			tcTeiltext.TopPadding=0;
			
			// Shows only risks with relevance above 3, so relevance 4 appears and 3 does not;
			// LockFilter is set to true.
			RenderRisikoBericht rrisk=new norlebex.Risiken.RenderRisikoBericht {
				Filter=x=>x.risk.Relevanz.Value>3,
				LockFilter=true
			};

			// Resulting indices: 0 title, 1 parts, 2 and 3 comment labels, 4 table, 5 cockpit
			// rating, 6 label, 7 simulation rating, 8 knock-out label, 9 risk report.
			Add(h1);
			Add(new RenderGesamtratingTeile());


			Add(new norlebex.Risiken.LabelRenderNoCopy(tcTeiltitel));
			Add(new norlebex.Risiken.LabelRenderNoCopy(tcTeiltext));
			
			Add(new RenderGesamtratingTabelle());
			Add(new RenderGesamtratingGesamtrating());

			Add(new norlebex.Risiken.LabelRenderNoCopy(tcTeiltitel));
			Add(new RenderGesamtratingGesamtrating());


			Add(new norlebex.Risiken.LabelRenderNoCopy(tcTeiltitel));
			Add(rrisk);
		}

		public void OnSortChanged(TableRenderInfo t) {
		}

		/// <summary>
		/// Element 5 gets fresh cockpit data and element 7 the cached simulation data, so the two
		/// overall ratings differ whenever findings supply an insolvency likelihood.
		/// </summary>
		public override void SetData(Paragraph ri) {
			RDoc doc=new RDoc(Document);
			ILocalizeString ls=Central.Instance.Translator();

			((LabelRenderInfo)ri[0]).text=ls["RatingCockpit"];

			RatingDataCockpit rd=new RatingDataCockpit(Document,BaseGesamtRating.CreateGesamtRating());
		
 			((RenderGesamtratingTeile)ri[1]).SetData(rd);
			((LabelRenderInfo)ri[2]).text=ls["RatingCockpit.comment1"];

			// The second comment is shown only when the risk option rtf is set; otherwise the
			// label is blanked.
			if (SimOptions.RisikoOptions().rtf)
				((LabelRenderInfo)ri[3]).text=ls["RatingCockpit.comment2"];
			else ((LabelRenderInfo)ri[3]).text="";

			((RenderGesamtratingTabelle)ri[4]).SetData(rd);
			((RenderGesamtratingGesamtrating)ri[5]).SetData(rd);



			BaseRatingData rdnew=(BaseRatingData)doc.doc["TELDAREL.RatingCockpit"];
			((LabelRenderInfo)ri[6]).text=ls["RatingCockpit.comment3"];
			((RenderGesamtratingGesamtrating)ri[7]).SetData(rdnew);

			
			// Collects knock-out texts: the annual-statement KO1 text, failed bank catalogue
			// items, and a CCC note.
			System.Text.StringBuilder sb;
			sb=new System.Text.StringBuilder();
			if (doc.Jahresabschluesse.KO1()!="")
				sb.AppendLine(doc.Jahresabschluesse.KO1());

			teldarel.data.rating rb=doc.doc.Get(UP.Bank);
			string[] bk=rb.IsKO(norlebex.BankBranche.BankExtension.bankenfragenkatalog);
			if (bk.Length>0) { 
				// The string array becomes the format arguments, so its single entry fills the
				// placeholder of comment4.
				if (bk.Length==1) {
					sb.AppendFormat(ls["RatingCockpit.comment4"],rb.IsKO(norlebex.BankBranche.BankExtension.bankenfragenkatalog));
					sb.AppendLine();
				} else {
					// With several items, a heading line is followed by one line per item.
					sb.AppendLine(ls["RatingCockpit.comment5"]);
					for (int x=0;x<bk.Length;++x) {
						sb.AppendLine(bk[x]);					
					}
				}
			}

			string coo=null;
			// The non-short-circuit & means Zeichen is evaluated even when option 14 is above 1.
			if (rb.GetOption(14)<=1 & rd.Zeichen(ref coo)=="CCC") {
				sb.AppendLine(ls["RatingCockpit.comment6"]);
			}

			((LabelRenderInfo)ri[8]).text=sb.ToString().TrimEnd(' ','\r','\n');

			((RenderRisikoBericht)ri[9]).SetData(doc,Evdavik.TableSettings.Get_Item("RisikoInventar"));
		}
	}

	/// <summary>
	/// m_unt is set to the base's m_doc, so both fields name the same RDoc built from the document.
	/// </summary>
	public abstract class RatingData: BaseRatingData {
		protected readonly Evdavik.Aggr.RDoc m_unt;

		public RatingData(BaseGesamtRating bgr,IDocument unt)
		: base(bgr,new RDoc(unt)) {
			m_unt=m_doc;
		}

		public override MehrjahresFinanzrating Finanzrating() {
			return m_unt.doc.Get(UP.Finanzkennzahlen);
		}

		/// <summary>
		/// Example: ErgebnisVorSteuer -50 and eigenkapital 30 in the reference year sum to -20, so
		/// the KO3 text plus a line break is returned; otherwise the result is empty.
		/// </summary>
		public string KO3() {
			if (ReferenceYear()["ErgebnisVorSteuer"]+ReferenceYear()["eigenkapital"]<=0 || NextYear()["eigenkapital"]<=0)
				return Central.Instance.Translator()["KO3"]+"\r\n";
			return String.Empty;
			
		}

		/// <summary>
		/// The reference year is the last annual statement.
		/// </summary>
		public override Jahresabschluss ReferenceYear() { 
			return m_unt.Jahresabschluesse.letzter(); 
		}

		/// <summary>
		/// The next year is the first planning entry, so this fails if there are no plannings.
		/// </summary>
		public override Jahresabschluss NextYear() {
			return m_unt.planungen[0];
		}

		public override teldarel.data.Risiko[] risiken() {
			return m_unt.doc.Get(norlebex.Risiken.RI.Risikoinventar).Risiken;
		}
	
		public override float branchen {
			get { return (float)m_unt.doc.Get(UP.Branche).gesamt(true,BrancheExtension.branchenfragenkatalog); }
		}

		public override float bankbeziehung {
			get { return (float)m_unt.doc.Get(UP.Bank).gesamt(false,BankExtension.bankenfragenkatalog); }
		}

		public override float erfolgspotentiale {
			get { return m_unt.doc.Get(UP.EP).GesamtratingErfolgspotentiale(); }
		}
		
		/// <summary>
		/// Reads the tuning member registered by RatingExtension.
		/// </summary>
		public override RatingTuning Tuning {
			get { RatingTuning rt=(RatingTuning)m_unt.doc["TELDAREL.RTuning"];
				return rt;
			}
		}

	}

	/// <summary>
	/// Uses the base rating's PoD and risk score, the external weights "TELDAREL.ZPE", and includes
	/// risks.
	/// </summary>
	public class RatingDataCockpit : RatingData {
		public RatingDataCockpit(IDocument unt,BaseGesamtRating bgr) : base(bgr,unt) {
		}

		public override float PoD() {
			return m_bgr.PoD(this);
		}

		public override Zukunftspotential ZukunftspotentialGewicht() {
			return m_doc.doc.Get<Zukunftspotential>("TELDAREL.ZPE");
		}

		public override bool MitRisiken {
			get { return true; }
		}
		
		public override float Risiko15 { 
			get { return m_bgr.risiko15(this); } 
		}
	}

	public class RatingDataCockpitSimulation: RatingDataCockpit {
		public RatingDataCockpitSimulation(IDocument unt,BaseGesamtRating bgr) : base(unt,bgr) {
		}

		/// <summary>
		/// If findings give an "Insolvenz" likelihood, PoD becomes beta*p+(1-beta)*PoD: beta 0.25,
		/// p 0.08 and PoD 0.02 give 0.02+0.015=0.035. When Findings() returns null, the ?. makes
		/// lik null and the unblended PoD is kept.
		/// </summary>
		public override float PoD() {
			float pod=m_bgr.PoD(this);
			Evdavik.Sim.Likeliness lik;
			lik=m_unt.doc.Findings()?.Likeliness["Insolvenz"];
			if (lik!=null) {
				double beta=SimOptions.RisikoOptions().Beta;
				pod=(float)(beta*lik.Probability+(1-beta)*pod);
			}

			return pod;
		}
	}

	/// <summary>
	/// PoD comes from the future-potential score through R15_To_P, risiko_p is zero and risks are
	/// excluded.
	/// </summary>
	public class RatingDataGesamtrating : RatingData {
		public RatingDataGesamtrating(IDocument unt,BaseGesamtRating bgr) : base(bgr,unt) {
		}

		public override float PoD() {
			return BaseRatingData.R15_To_P(Zukunftspotential15());
		}

		public override float risiko_p() {
			return 0;
		}

		/// <summary>
		/// The internal overall rating uses the internal future potential weights, while the
		/// cockpit uses the external ones ("TELDAREL.ZPE").
		/// </summary>
		public override Zukunftspotential ZukunftspotentialGewicht() {
			return m_doc.doc.Get<Zukunftspotential>("TELDAREL.ZPI");
		}

		public override bool MitRisiken {
			get { return false; }
		}

		/// <summary>
		/// Always throws, matching MitRisiken being false for this type.
		/// </summary>
		public override float Risiko15 {
			get { throw new System.InvalidOperationException(); }
		}

	}

	/// <summary>
	/// Same as the overall rating but based on the planned financial figures.
	/// </summary>
	public class RatingDataGesamtratingPlanung : RatingDataGesamtrating {
		public RatingDataGesamtratingPlanung(IDocument unt,BaseGesamtRating bgr) : base(unt,bgr) {
		}

		public override MehrjahresFinanzrating Finanzrating() {
			return m_unt.doc.Get(UP.FinanzkennzahlenPlanung);
		}
	}

	/// <summary>
	/// fkorrektur holds eight corrections applied to the financial rating; korrektrisk and
	/// korrektby are passed on to the sensitivity risk rating.
	/// </summary>
	public class RatingDataSensitivitaetSimulation : RatingDataCockpit {
		public double[] fkorrektur;
		public int korrektby;
		public teldarel.data.Risiko korrektrisk;

		public RatingDataSensitivitaetSimulation(IDocument unt,BaseGesamtRating bgr) : base(unt,bgr) {
			fkorrektur=new double[8];
		}

		
		public override MehrjahresFinanzrating Finanzrating() {
			MehrjahresFinanzrating r=base.Finanzrating();
			// Assigns the array reference itself, so later edits to fkorrektur change the array
			// held by r.
			r.Korrekturen=fkorrektur;
			return r;
		}

		public override float RisikoGesamtrating(IRisikoOptions options) {
			// Uses the last annual statement as the base year for the sensitivity calculation.
			return m_bgr.RisikoGesamtratingSensitivitaet(this,options,m_unt.Jahresabschluesse.letzter(),korrektrisk,korrektby);
		}

		public RDoc unt {
			get { return m_unt; }
		}
	}
	[ExtensionAttribute("Rating","Rating")]
	public class RatingExtension: Extension {
		/// <summary>
		/// Registers the tuning member and the internal and external future-potential weights read
		/// by the RatingData subclasses.
		/// </summary>
		public RatingExtension() {
			m_DisplayName="TELDAREL Tuning";
			AddSpecification(new MemberSpecification("TELDAREL.RTuning",typeof(RatingTuning),"RatingTuning"));
			AddSpecification(new MemberSpecification("TELDAREL.ZPI",typeof(Zukunftspotential),"ZukunftspotentialIntern"));
			AddSpecification(new MemberSpecification("TELDAREL.ZPE",typeof(Zukunftspotential),"ZukunftspotentialExtern"));
		}

		/// <summary>
		/// Each weight member starts as a Clone of its constant instead of the constant itself;
		/// every other member, tuning included, gets null.
		/// </summary>
		public override object CreateDataObject(IWritableDocument doc,IDocumentMemberSpecification m) {
			if (m.MemberName=="TELDAREL.ZPI") return rconstants.ZukunftspotentialIntern.Clone();
			if (m.MemberName=="TELDAREL.ZPE") return rconstants.ZukunftspotentialExtern.Clone();
			return null;
		}
	}

	/// <summary>The document's rating fine-tuning (TELDAREL.RTuning), Ctrl+Alt+P.</summary>
	[OptionsPage("RatingTuning","Rating-Feineinstellung")]
	public class RatingTuningPage: OptionsPageDefinition {
		public RatingTuningPage(): base("RatingTuning","RatingTuning") {

		}

		public override UserControl CreatePage(IFormOptions form,IDocument doc) {
			// Opens the fine-tuning editor on the document's own tuning object.
			return new FormDehnung(form,(RatingTuning)doc["TELDAREL.RTuning"]);
		}
	}

	[OptionsPage("Gesamtrating","Gesamtrating")]
	public class RatingOptionsPage: OptionsPageDefinition {
		public RatingOptionsPage(): base("Gesamtrating","Rating") {

		}

		public override UserControl CreatePage(IFormOptions form,IDocument doc) {
			// Passes both weight sets, internal first and external second, to the rating page.
			return new RatingPage((FormOptions)form,(Zukunftspotential)doc["TELDAREL.ZPI"],(Zukunftspotential)doc["TELDAREL.ZPE"]);
		}
	}
}
