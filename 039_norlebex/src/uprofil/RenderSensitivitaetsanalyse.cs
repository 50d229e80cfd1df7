namespace norlebex.uprofil
{
	using System.Linq;
	using System.Windows.Forms;
	using System.Drawing;
	using System.Windows.Forms.DataVisualization.Charting;
	
	using Key	= Evdavik.Key<Evdavik.Documents.DocMbr>;

	using Evdavik;
	using Evdavik.Aggr;
	using static Evdavik.Central;
	using Evdavik.Render;
	using Evdavik.Nodes;
	using Evdavik.BaseCtrl;
	using Evdavik.Services;
	using Evdavik.Aggr.Charts;
	using Evdavik.Infrastructure;
	using Evdavik.Infrastructure.Attributes;
	using Evdavik.Documents;

	using teldarel.data;
	using teldarel.MJPlanung;

#if SENSAN_TEMPLATE_CHART // older copy; SensitivitaetChartContent.cs (ISensitivities) is built
	/// <summary>
	/// Chart with one series per member of the template item "sensitivitaetsanalyse" of the
	/// account's adapter template.
	/// </summary>
	class SensitivitaetChartContent : MSChartContent<Jahresabschluss>
	{
		readonly string CId;
		
		public SensitivitaetChartContent(string cid, Jahresabschluss ja) : this(cid, ja, null)
		{
		}
		
		public SensitivitaetChartContent(string cid, Jahresabschluss ja, string modid) : base(ja, "ja")
		{
			var ta = (ITemplate<PropertyProvider>) ja.AdapterTemplate;
			var termins = ta.GetItem("sensitivitaetsanalyse");
			var t = Central.Instance.Translator();

			CId = cid;

			Position = t["SENSAN.GrafikTitel"];
			AddSeriesFromLocations(termins.members.Select(m => m.fql));
		}

		public override void SetStyle(Chart chart)
		{
			chart.BackColor = Color.White;

			var ca	= new ChartArea("area");
			var o	= Central.Instance.CentralOptions(Evdavik.Resources.ContextCommon);

			ca.BackColor = Color.White;
			ca.AxisY.MajorGrid.LineColor = o.gridColor;
			ca.AxisY.LineColor = o.gridColor;
			ca.AxisY2.MajorGrid.LineColor = o.gridColor;
			ca.AxisY2.LineColor = o.gridColor;

			chart.ChartAreas.Add(ca);
			chart.Titles.Add(new Title(Position));
			SetChartColors(chart, TrendlineContentTemplate.Dot());
		}
	}
	
#endif
	[Help("S5.html")]
	[Node("SENSAN","Sensitivitätsanalyse")]
	public class ReportSensitivitaetsanalyseNode : FormNode, IJahresabschlussChild
	{
		private FastWrap<Jahresabschluesse> planungen;
		private MultiChartControl m_form;

		public override System.Windows.Forms.Control control()
		{
			// The control is created on first use. CreateRenderInfo and ToForm both call control()
			// so that m_form exists before they use it.
			if (m_form == null)
				m_form = new MultiChartControl() {Columns = 1};

			return m_form;
		}

		public override string FullName
		{
			get
			{
				return base.FullName + " " + Jahresabschluss.jahrgang;
			}
		}

		public Jahresabschluss Jahresabschluss
		{
			get;
			set;
		}

		public string JAID
		{
			get;
			set;
		}

		public override NodeID NodeUniqueID
		{
			get
			{
				return new NodeID("#JA#\\\\" + JAID + "\\\\" + NodeName);
			}
		}

		public override bool Copyable()
		{
			return true;
		}

		public override Evdavik.Render.Paragraph CreateRenderInfo(bool printing)
		{
			if (printing)
			{
				if (m_form == null)
				{
					control();
				}

				return m_form.CreateParagraph();
			}

			// A paragraph is produced only for printing; otherwise null is returned.
			return null;
		}

		public override DataObject GetCopyDataObject()
		{
			return m_form.GetCopyDataObject();
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();

			planungen	= JA.PLANJAHRESABSCHLUESSE.Wrap(m_document);
		}

		public override bool Printable(ref string comment)
		{
			// Only the first plan account is checked. If all five positions are exactly 0.0, the
			// node counts as having no plan data and is not printable. The non-short-circuit &
			// evaluates all five lookups.
			var zero = planungen.Content[0];
			var r =  ((zero["umsatz"]            == 0.0) & 
					  (zero["personalaufwand"]   == 0.0) &
					  (zero["sonstigeraufwand"]  == 0.0) &
					  (zero["materialaufwand"]   == 0.0) &
					  (zero["zinsaufwendungen"]  == 0.0));
			
			// The message is written only when the caller passes a non-null comment.
			if(r && comment != null)
				comment = Central.Instance.Translator()["KeinePlandaten"];

			return !r;
		}

		public override void ToForm()
		{
			base.ToForm();

			control();

			// Clearing first stops repeated ToForm calls from stacking charts.
			m_form.Clear();

			var chart = new SensitivitaetChartContent (string.Empty, Jahresabschluss).CreateMSChart(Document);

			if (chart != null)
				m_form.AddChart(chart);
		}
	}
}
