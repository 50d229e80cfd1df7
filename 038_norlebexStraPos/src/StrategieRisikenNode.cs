/*
 * Shows and saves the risk inventory of one strategy dimension as a tree node. control() builds a
 * form that all instances share, ToForm fills it from the dimension's risikoinventar, and FromForm
 * writes the edits back.
 */
using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Controls;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.TransferItems;
using Evdavik.Utilities;
using teldarel.common;
using static Evdavik.Services._CommonServices;
using static Evdavik.Services._AggrServicesExtension;
using norlebex.StraPos.forms;

namespace norlebex.StraPos
{
	/// <summary>
	/// Allgemeiner Teil der Strategie
	/// </summary>
	[Help("A11.html")]
	public class StrategieRisikenNode : FormNode
	{
		/// <summary>
		/// This field is static, so every node of this type uses the same form. It is built only
		/// once, with the tab titles and selected tab of the node that first calls control().
		/// </summary>
		private static StrategieRisiken form = null;
		private readonly StrategieDimension str;
		private readonly string[] tabitems;
		private readonly int cursel;

		public StrategieRisikenNode(
			IDocument doc,
			StrategieDimension str,
			string[] tabitems,
			int cursel,
			int icon
		)
		: base(Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["SPos.Risiken"], icon, doc)
		{
			this.str = str;
			this.tabitems = tabitems;
			this.cursel = cursel;
		}

		public override Control control()
		{
			if (form == null)
			{
				form = new StrategieRisiken(tabitems, cursel);
			}
			return form;
		}

		/// <summary>
		/// Uses the shared form directly, so control() must have created it before this runs;
		/// ToForm has the same precondition.
		/// </summary>
		public override void FromForm()
		{
			form.GetData(str.risikoinventar);
		}

		public override string heading()
		{
			return str.bezeichnung();
		}

		public override void ToForm()
		{
			form.SetData(str.risikoinventar, str);
		}
	}
}
