/*
 * Assembles the risk cockpit: a title label, a cockpit that combines key figures with the
 * distribution chart of the result "ErgebnisVorSteuer", the risk report table and, in the node
 * only, the risk matrix. RisikoCockpitNode and RisikoCockpitReport both build these parts in a
 * fixed order and fill them by index in SetData. In PreRender they lay out the table first, so
 * that on screen its width becomes the page width for the cockpit and title. The node ties every
 * part to its Year and Alternative, and it counts as printable only when simulation findings
 * exist.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Aggr;
// using Evdavik.Element;
using Evdavik.Elements.Table;
using Evdavik.Render;
using teldarel.data;
// using Evdavik.Renderings;
using Evdavik.GlobalRes;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Infrastructure.Interfaces.Global;
using Evdavik.BaseCtrl;
using Evdavik.Sim;
using Evdavik.Services;
using Evdavik.Formatting;

namespace norlebex.Risiken
{
	[Evdavik.Infrastructure.Attributes.NodeAttribute("RCOCKPIT","Risikocockpit")]
	[Help("RS6.html")]
	public class RisikoCockpitNode: ReportRisikoInventarBase,IPreRender, IAlternativeChild, IYearChild
	{
		public override Control control()
		{
			this.Form.BackColor = Color.White;
			return this.Form;
		}

		public override Paragraph CreateRenderInfo(bool printing)
		{
			TableRenderInfo tri = new RenderRisikoBericht();
			tri.SortChanged += new TableRenderInfo.SortChangedEventHandler(this.OnSortChanged);
			LabelRenderNoCopy ri0 = new LabelRenderNoCopy(TableStyles.Title) {ForcePageBreakBefore=true};
			// Unbounded MaxSize and zero top and right padding fit the distribution chart into the
			// cockpit. It shows the result for this node's year and alternative.
			var ri1 = new Evdavik.Aggr.Charts.RenderVerteilung() {MaxSize=new Point(Int32.MaxValue,Int32.MaxValue)};
			ri1.InnerPadding.Top = 0;
			ri1.InnerPadding.Right = 0;
			ri1.verteilung = new Evdavik.Sim.ResultName("ErgebnisVorSteuer",Year,Alternative);
			// The order here is fixed: 0 is the title, 1 is the cockpit, 2 is the table and 3 the risk matrix (risk map).
			// PreRender and SetData look these up by index, so reordering this array breaks both.
			RenderInfo[] ris = new RenderInfo[]{ri0,new CockpitRenderInfo(new RenderInfo[]{new RenderRisikoKennzahlenCockpit{Alternative=Alternative},ri1}),tri,new RenderRisikomatrix()};
			// Every part is laid out in landscape. Parts that implement IAlternativeChild or
			// IYearChild take over the node's values.
			foreach (RenderInfo ri in ris)
			{
				ri.Landscape = true;
				if((ri as IAlternativeChild)!=null)
					(ri as IAlternativeChild).Alternative = Alternative;
				if((ri as IYearChild)!=null)
					(ri as IYearChild).Year = Year;
			}
			return new Evdavik.Render.Paragraph(ris, this){pre=this};
		}
		
		protected override void OnSetDocument()
		{
			base.OnSetDocument ();
			// Runs after the base call so that m_document is set. Printable reads the findings
			// through this wrapper.
			m_sim = new SafeWrap<Findings>(m_document,SimResult.Findings);
		}
		
		public int Year{get;set;}
		public int Alternative{get;set;}
		private SafeWrap<Findings> m_sim;

		#region IPreRender Members

		public void PreRender(Paragraph r, RenderLayoutArgs rla)
		{
			rla.SetLandscape();
			// The matrix at index 3 is not laid out here.
			r.Statements()[2].render(rla);
			if(!rla.printing && !r.Statements()[2].size.IsEmpty)
				rla.pagewidth = r.Statements()[2].size.Width;
			r.Statements()[1].render(rla);
			r.Statements()[0].render(rla);
		}
		
		public override bool Printable(ref string comment)
		{
			// A comment already supplied by the caller is kept; otherwise the translated
			// missing-result text is set.
			if(m_sim.Content==null && comment==null)
				comment = Evdavik.Central.Instance.Translator()["ResultMissing"];
			return m_sim.Content!=null;
		}
		
		/// <summary>
		/// The title shows the jahrgang of the planning for Year. The table gets its filter only
		/// after its data, and the matrix receives the legend, the relevance setting and the
		/// currency text.
		/// </summary>
		public override void SetData(Paragraph ri)
		{
			((LabelRenderNoCopy)ri[0]).text = Evdavik.Central.Instance.Translator()["RisikoCockpit"]+" "+data.planungen[Year].jahrgang;
			((CockpitRenderInfo)ri[1]).setdata(data);
			((RenderRisikoBericht)ri[2]).SetData(data,m_user);
			SetFilter((RenderRisikoBericht)ri[2]);
			((RenderRisikomatrix)ri[3]).setdata(new Legende(data), data.doc.Risikorelevanz(), data.currency.text());
		}
		
		protected override string SettingsName
		{
			get{return "RisikoCockpit";}
		}
		#endregion
	}
	

	/// <summary>
	/// A label whose DisableCopy returns true. The parameterless constructor passes a null style.
	/// </summary>
	public class LabelRenderNoCopy : LabelRenderInfo
	{
		public LabelRenderNoCopy() : base(null) {}
		public LabelRenderNoCopy(TableItem style) : base(style) {}
		
		public override bool DisableCopy()
		{			
			return true;
		}
	}
	
	[Evdavik.Infrastructure.Attributes.ReportAttribute("Risikocockpit","Risikocockpit")]
	public class RisikoCockpitReport : Evdavik.Render.Paragraph, IRenderDocument,IPreRender
	{
		/// <summary>
		/// The report always uses year 0 and alternative 0 and has no matrix. Its statements are
		/// title, cockpit and table at indices 0 to 2, as SetData and PreRender expect.
		/// </summary>
		public RisikoCockpitReport()
		{
			Add(new LabelRenderInfo(null));
			// neue Seite
			new LabelRenderInfo(TableStyles.Title) { ForcePageBreakBefore=true};
			var ri1 = new Evdavik.Aggr.Charts.RenderVerteilung() {MaxSize=new Point(Int32.MaxValue,Int32.MaxValue)};
			ri1.InnerPadding.Top = 0;
			ri1.InnerPadding.Right = 0;
			ri1.verteilung = new Evdavik.Sim.ResultName("ErgebnisVorSteuer",0,0);
			Add(new CockpitRenderInfo(new RenderInfo[]{new RenderRisikoKennzahlenCockpit(),ri1}));
			TableRenderInfo ri = new RenderRisikoBericht();
			ri.SortChanged += new TableRenderInfo.SortChangedEventHandler(this.OnSortChanged);
			Add(ri);
			foreach (RenderInfo rin in Statements())		
				rin.Landscape=true;
		}
		
		public void Create()
		{
		}
		
		public void OnSortChanged(TableRenderInfo t)
		{
		}

		#region IPreRender Members

		public void PreRender(Paragraph r, RenderLayoutArgs rla)
		{
			rla.SetLandscape();
			r.Statements()[2].render(rla);
			// beim tatsächlichen Druck am schmalen Drucker ist die breite kleiner
			if(!rla.printing && !r.Statements()[2].size.IsEmpty)
				rla.pagewidth = r.Statements()[2].size.Width;
			r.Statements()[1].render(rla);
			r.Statements()[0].render(rla);
		}

		public override void SetData (Paragraph ri)
		{
			// Builds its own RDoc from Document and passes no user to the table.
			RDoc doc = new RDoc(Document);
			((LabelRenderInfo)ri[0]).text = Evdavik.Central.Instance.Translator()["RisikoCockpit"]+" "+doc.planungen[0].jahrgang;
			((CockpitRenderInfo)ri[1]).setdata(doc);
			((RenderRisikoBericht)ri[2]).SetData(doc,null);
		}
		
		#endregion

		#region IRenderDocument Members

		public void SetDocument(Evdavik.Documents.IDocument doc)
		{
		}

		#endregion
	}
}
