/*
 * Navigator node that shows the single-year top key figures of one annual account through a
 * RenderTopkennzahlen paragraph. The account is passed to the renderer unchanged, or replaced by
 * ModifyJACallback's result when that callback is set. The position terms come from the first
 * Topkennzahlen entry of the JA configuration.
 */
namespace norlebex.uprofil
{
	using System.Drawing.Imaging;
	using System.Linq;

	using Evdavik;
	using Evdavik.Aggr;
	using Evdavik.BaseCtrl;
	using static Evdavik.Central;
	using Evdavik.Nodes;
	using Evdavik.Formatting;
	using Evdavik.Render;
	using Evdavik.Elements.Table;
	using Evdavik.Infrastructure.Attributes;
	using Evdavik.Documents;
	using Evdavik.Properties;

	using teldarel.data;
	using teldarel.MJPlanung;

	[Help("U7.html")]
	[Node("TOPKZ","Top-Kennzahlen (einjährig)")]
	public class TopKennzahlenNode : PrintableRenderedNode, IJahresabschlussChild
	{
		protected ModifyJA ModifyJACallback;
		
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
				// Uses the same ID scheme as the other annual-account child nodes, so nodes of
				// different subtrees stay distinct through JAID.
				return new NodeID("#JA#\\\\" + JAID + "\\\\" + NodeName);
			}
		}

		public override Paragraph CreateRenderInfo(bool printing)
		{
			var r = new Paragraph(new RenderTopkennzahlen(), this);

			return r;
		}

		public override string heading()
		{
			if (Jahresabschluss == null)
				return Text;

			// Text and year are joined with no separator.
			return Text + Jahresabschluss.jahrgang;
		}

		public override bool Printable(ref string comment)
		{
			// The account's print comment is written only when the caller passes a non-null
			// comment; the node is always printable.
			if (comment != null)
				Jahresabschluss.PrintComment(ref comment);

			return true;
		}


		public override void SetData(Paragraph ri)
		{
			var ja			= ModifyJACallback == null ? Jahresabschluss : ModifyJACallback(Jahresabschluss, m_document);

			((RenderTopkennzahlen) ri[0]).SetData(Document, ja, ((JAConfigN) Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Central.Instance))).Topkennzahlen[0].members.ConvertAll(c => c.position).ToArray());
		}
	}
}
