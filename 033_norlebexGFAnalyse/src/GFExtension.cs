/*
 * Registers the business-field analysis as an extension with three document members, reads its
 * catalogues from the configuration, and holds the data types and tree nodes that edit those
 * members. Each node creates its form lazily in control(); ToForm copies the document members into
 * the form and FromForm copies them back, both after calling the base method. Members are always
 * looked up through the DocMbr keys declared on GFExtension.
 */
global using DataCircle = norlebex.BeteiligungsControlling.DataCircle;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;
using norlebex.GFAnalyse.definition;

namespace norlebex.GFAnalyse
{
	/// <summary>Business-field analysis: the business fields, the success-potential answers and the industry rating of a document.</summary>
	[Extension("GFAnalyse", "Geschäftsfeld-Analyse")]
	[ConfigFile("NORLEBEX.Erfolgspotentiale", "Erfolgspotentiale-Definition", typeof(Erfolgspotentiale))]
	[ConfigFile("NORLEBEX.Branchenattraktivitaet", "Branchenattraktivität-Definition", typeof(BranchenAttraktivitaet))]
	public class GFExtension : Extension
	{
		/// <summary>
		/// The string is the member's key in the document; the specifications in the constructor
		/// and the nodes' Get calls both go through these fields, so the key is written in one
		/// place.
		/// </summary>
		public static readonly DocMbr<Geschaeftsfelder> SGF = (DocMbr<Geschaeftsfelder>)"NORLEBEX.SGF";
		public static readonly DocMbr<Erfolgspotential> EP = (DocMbr<Erfolgspotential>)"NORLEBEX.EP";
		public static readonly DocMbr<BranchenRating> Branchenrating = (DocMbr<BranchenRating>)"NORLEBEX.Branchenrating";
		/// <summary>Slope of the value matrix' cash line: excess return = cash * relative growth.</summary>
		public const double cash = 1.0;

		public GFExtension()
		{
			AddSpecification(new MemberSpecification(SGF.Name, typeof(Geschaeftsfelder), "Geschaeftsfelder"));
			// Of the three members only EP gets a merger, and it is built with SGF's key as well
			// as its own.
			AddSpecification(new MemberSpecification(EP.Name, typeof(Erfolgspotential), "Erfolgspotential") { Merger = new DefaultOverwriteMerger(EP, "Erfolgspotentiale der Geschäftsfelder", SGF.Name) });
			AddSpecification(new MemberSpecification(Branchenrating.Name, typeof(BranchenRating), "BranchenRating"));
		}

		public override void CheckFinalConfig()
		{
			base.CheckFinalConfig();
			// A missing catalogue shows a translated message but does not stop the check; it runs
			// after the base check.
			if (katalog.Erfolgspotentiale == null || katalog.Branchenattraktivitaet == null)
				MessageBox.Show(Central.Instance.Translator()["VC.GFAnalyseKatalogFehlt"]);
		}
	}

	/// <summary>The analysis' catalogues from the configuration (null when the config file is missing).</summary>
	public static class katalog
	{
		/// <summary>
		/// Each access looks the catalogue up again; nothing is cached here, and a missing config
		/// file yields null.
		/// </summary>
		public static Erfolgspotentiale Erfolgspotentiale => Central.Instance.Catalog().Get<Erfolgspotentiale>("NORLEBEX.Erfolgspotentiale");
		public static Krisenfragen Krisenfragen => Central.Instance.Catalog().Get<Krisenfragen>("NORLEBEX.Krise");
		public static BranchenAttraktivitaet Branchenattraktivitaet => Central.Instance.Catalog().Get<BranchenAttraktivitaet>("NORLEBEX.Branchenattraktivitaet");
	}

	/// <summary>A strategic business field.</summary>
	public class SGF
	{
		/// <summary>
		/// XmlSerializer writes index as an attribute and the other public fields as elements.
		/// </summary>
		[XmlAttribute] public int index;
		public string lang;
		public double wachstumsrate, umsatz, umsatzrendite, kapitalbedarf, WACC, marktwachstum;

		public SGF() { }
		public SGF(string lang, double wachstumsrate, double umsatz, double umsatzrendite, double kapitalbedarf, double WACC, double marktwachstum)
		{
			this.lang = lang; this.wachstumsrate = wachstumsrate; this.umsatz = umsatz; this.umsatzrendite = umsatzrendite;
			this.kapitalbedarf = kapitalbedarf; this.WACC = WACC; this.marktwachstum = marktwachstum;
		}

		/// <summary>Return on capital employed: profit (revenue * margin) over the capital need.</summary>
		public double ROCE() => umsatz * umsatzrendite / kapitalbedarf;
	}

	/// <summary>Weight of one success-potential question.</summary>
	[XmlType("Wichtung", Namespace = "NORLEBEX")]
	public class Wichtung
	{
		/// <summary>
		/// Both values are serialized as attributes of a Wichtung element in the NORLEBEX
		/// namespace.
		/// </summary>
		[XmlAttribute] public string Nr { get; set; }
		[XmlAttribute] public int Gewicht { get; set; }
		public Wichtung() { }
		public Wichtung(string nr, int gewicht) { Nr = nr; Gewicht = gewicht; }
	}

	/// <summary>A bar chart statement; SetData shows the points as one bar row.</summary>
	public class RenderBarChart : ChartRenderInfo
	{
		/// <summary>
		/// Replaces all rows with a single bar row.
		/// </summary>
		public void SetData(ref DataPoint[] data)
		{
			chart.ClearRows();
			var row = new BarChartRow { points = (DataPoint[])data.Clone() };
			// The points are renumbered 0, 1, 2 … as x values, so bars are placed by their
			// position in the array, whatever x value they carried.
			for (int i = 0; i < row.points.Length; i++) row.points[i].xvalue = i;
			chart.AddRow(row);
		}
	}
}
// namespaces only named in using directives of this part
namespace norlebex.GFAnalyse.interfaces { }
namespace Evdavik.Erfolgsfaktoren { }
namespace Evdavik.GFFrame { }
namespace Evdavik.Documents.FormLayout { }
namespace Evdavik.Base { }
namespace Evdavik.Streaming.Xml { }
namespace Evdavik.Xml.Unserialize { }
namespace Evdavik.Xml.Serialize { }
namespace Render { }
namespace Evdavik.Elements.Render { }
namespace teldarel.gp { }
namespace teldarel.communication { }
namespace teldarel.data.management { }
namespace teldarel.data.value { }
namespace teldarel.data.collection { }
namespace Evdavik.Documents { static class DocumentServices { } }
namespace norlebex.GFAnalyse
{
	/// <summary>One questionnaire group of the industry attractiveness: shows and keeps its answers in the document's BranchenRating.</summary>
	public class BranchenNode : Evdavik.Nodes.FormNode
	{
		readonly BranchenGruppe m_gruppe;
		forms.BranchenFragen form;
		public BranchenNode(BranchenGruppe gruppe) { m_gruppe = gruppe; Text = gruppe.Name; }
		public override System.Windows.Forms.Control control()
		{
			// The form is built once, on the first call, with the rating member present at that
			// time.
			if (form == null) { var b = m_document.Get<BranchenRating>(GFExtension.Branchenrating); form = new forms.BranchenFragen(b, m_gruppe); }
			return form;
		}
		/// <summary>
		/// ToForm fetches the rating again each time and hands over the business fields before the
		/// answers.
		/// </summary>
		public override void ToForm() { base.ToForm(); if (form != null) { var b = m_document.Get<BranchenRating>(GFExtension.Branchenrating); form.SetSGF(m_document.Get(GFExtension.SGF)); form.SetData(ref b); } }
		/// <summary>
		/// Before control() has built the form, FromForm writes nothing back.
		/// </summary>
		public override void FromForm() { base.FromForm(); if (form != null) { var b = m_document.Get<BranchenRating>(GFExtension.Branchenrating); form.GetData(ref b); } }
	}
}
namespace norlebex.GFAnalyse
{
	/// <summary>Input of the strategic business fields (form SGF1).</summary>
	[Node("SGF", "Geschäftsfelder")]
	public class SGFNode : Evdavik.Nodes.FormNode
	{
		forms.SGF1 form;
		/// <summary>
		/// The form is created on the first call; TryGetControl returns it without creating it, so
		/// it gives null until then.
		/// </summary>
		public override System.Windows.Forms.Control control() => form ?? (form = new forms.SGF1());
		/// <summary>
		/// The document currency is passed along with the business fields.
		/// </summary>
		public override void ToForm() { base.ToForm(); form?.SetData(m_document.Get(GFExtension.SGF), m_document.Currency()); }
		public override System.Windows.Forms.Control TryGetControl() => form;
		public override void FromForm() { base.FromForm(); form?.GetData(m_document.Get(GFExtension.SGF)); }
	}

	/// <summary>Success-potential questionnaire: one EPFrage per catalogue question on the Perspektive page.</summary>
	[Node("GFErfolgspotentiale", "Erfolgspotentiale")]
	public class ErfolgspotentialNode : Evdavik.Nodes.FormNode
	{
		Forms.Perspektive form;
		public override System.Windows.Forms.Control control()
		{
			if (form == null)
			{
				form = new Forms.Perspektive();
				// Each catalogue question becomes one EPFrage control, added in catalogue order,
				// only when the form is first built.
				foreach (var f in katalog.Erfolgspotentiale.Fragen) form.Controls.Add(new Forms.EPFrage(f, false));
			}
			return form;
		}
		/// <summary>
		/// The business fields travel with the answers in both directions.
		/// </summary>
		public override void ToForm() { base.ToForm(); form?.SetData(m_document.Get(GFExtension.SGF), m_document.Get(GFExtension.EP)); }
		public override void FromForm() { base.FromForm(); form?.GetData(m_document.Get(GFExtension.SGF), m_document.Get(GFExtension.EP)); }
	}
}
