/*
 * Connects risk-factor data stored in a document to editing forms, and names the keys under which
 * that data is stored. PlanRFNode builds its PlanRF form lazily from the template of the
 * Jahresabschluss it was given, and hooks up auto-updating transferers. RisikoFaktorenNode fills a
 * FormRFDefinition with the document's inventory and the current definitions. RF holds typed keys:
 * some read document members, and the TFI and Code keys read the simulation context.
 */
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.Documents;
// using Evdavik.TreeView;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Properties;
using Evdavik.Destiny;
using Evdavik.TimeSeries;
using Evdavik.Controls;
using norlebex.Risikofaktor.forms;
using norlebex.uprofil;
using teldarel.data;
using System;
using System.Linq;
using System.Windows.Forms;
using System.CodeDom;
using System.CodeDom.Compiler;
using zip = System.IO.Compression;

namespace norlebex.Risikofaktor
{
	[Node("Planannahmen", "Planannahmen")]
	public class PlanRFNode : PrintableNode, IRendering, IJahresabschlussChild
	{
		protected PlanRF form;
		protected Jahresabschluss planung;
		protected SafeWrap<Faktoreninventar> rfi;
		protected RDoc doc;

		private string m_id;

		/// <summary>
		/// Rebuilds the doc and rfi wrappers each time a document is set, so ToForm, which reads
		/// doc.currency, needs a document to be set first.
		/// </summary>
		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			doc = new RDoc(Document);
			rfi = RF.RFI.Wrap(Document);
		}

		public override Control control()
		{
			// The form and its transferers are built once, on the first call. planung must already
			// be set through IJahresabschlussChild, because CreateForm reads its Template.
			if (form == null)
			{
				CreateForm();

				m_transfer = new Transferer(form);
				m_transfer.AutoUpdate = true;
				form.CreateTransferers(m_transfer, new uprofil.Forms.Input.PropertyTransfer(planung));
			}

			return form;
		}

		public void CreateForm()
		{
			// The `as` cast gives null when the template is not a PropertyTemplate, and that null
			// goes to the form constructor.
			form = new PlanRF(planung.Template as Evdavik.Properties.PropertyTemplate);
		}

		public override void ToForm()
		{
			// The currency is set before the base transfer copies values into the form.
			form.SetCurrency(doc.currency);
			base.ToForm();
		}

		public override void FromForm()
		{
			base.FromForm();
		}		

		void IRendering.SetData(Evdavik.Render.Paragraph ri)
		{			
		}	

		Jahresabschluss IJahresabschlussChild.Jahresabschluss
		{
			get { return planung; }
			set { planung = value; }
		}

		string IJahresabschlussChild.JAID
		{
			get { return m_id; }
			set { m_id = value; }
		}
	}

	[Node("RFDefinition", "Risikofaktoren-Definiton")]
	public class RisikoFaktorenNode : FormNode
	{
		protected FormRFDefinition m_form;
		protected FastWrap<Faktoreninventar> m_fi;		

		public RisikoFaktorenNode()
		{

		}

		public override Control control()
		{
			return Form;
		}

		protected FormRFDefinition Form
		{
			// Creates the form on first access and reuses it afterwards.
			get { return m_form ?? (m_form = new FormRFDefinition()); }
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_fi = RF.RFI.Wrap(m_document);		
		}

		public override void ToForm()
		{
			base.ToForm();
			// After the data is reloaded, the current row index is set again, or row 0 if nothing
			// was selected, so the selection survives a refresh.
			Form.SetData(m_fi.Content, RFSetup.CurrentDefinitions.All);
			if (Form.GetCurrentRow() == null)
			{
				Form.SetCurrentRow(0);
			}
			else
			{
				Form.SetCurrentRow(Form.GetCurrentRow().Index);
			}
		}
	}

	public static class RF
	{
		/// <summary>
		/// Typed keys are built from strings; the DocMbr keys address document members.
		/// </summary>
		public static readonly DocMbr<RFUserDefinition> UDF = "RF.UDF";
		public static readonly DocMbr<Evdavik.Matrix.SparseMatrix> Plan = "RF.Plan";
		public static readonly DocMbr<RFResultLabel> Label = "RF.Label";

		public static readonly DocMbr<Faktoreninventar> RFI = "NORLEBEX.RFI";

		/// <summary>
		/// These two keys read values from the simulation context rather than from the document.
		/// </summary>
		public static readonly Evdavik.Sim.SimContextMember<IThreadedFaktoreninventar> TFI = "RF";
		public static readonly Evdavik.Sim.SimContextMember<string> Code = "RFCode";
	}
}
