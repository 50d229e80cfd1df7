/*
 * Shows the preventive measures of one strategy dimension in a static RisikoPraeventiveMassnahme
 * form that all instances share. control() creates the form on first use with that node's tab
 * items and selection. ToForm then loads the current node's measures, the document currency and
 * the staff list. FromForm calls the form's own read-back. control() must run before ToForm or
 * FromForm, since both use the static form.
 */
#region

using System.Windows.Forms;
using norlebex.StraPos.forms;
using teldarel.common;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Controls;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
using Evdavik.TransferItems;

#endregion

namespace norlebex.StraPos
{
	[Help("A12.html")]
	public class RisikoPraeventiveMassnahmenNode : FormNode
	{
		protected readonly StrategieDimension str;
		protected readonly string[] tabitems;
		protected readonly int cursel;

		/// <summary>
		/// The node title comes from translator key "SPos.Massnahmen".
		/// </summary>
		public RisikoPraeventiveMassnahmenNode(IDocument doc, StrategieDimension str, string[] tabitems,
			int cursel, int icon)
			: base(Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["SPos.Massnahmen"], icon, doc)
		{
			this.str = str;
			this.tabitems = tabitems;
			this.cursel = cursel;
		}

		/// <summary>
		/// Because it is static, the tabitems and cursel of later nodes have no effect once the
		/// form exists.
		/// </summary>
		private static RisikoPraeventiveMassnahme _sharedform;

		public override Control control()
		{
			return _sharedform ?? (_sharedform = new RisikoPraeventiveMassnahme(tabitems, cursel));
		}

		public override void FromForm()
		{
			_sharedform.fromform();
		}

		public override string heading()
		{
			return str.bezeichnung();
		}

		public override void ToForm()
		{
			_sharedform.ToForm(m_document.Currency(), str.massnahmen, str);
			_sharedform.SetMitarbeiter(m_document.Get<Mitarbeiter>(Allg.MITARBEITER));
		}
	}
}
