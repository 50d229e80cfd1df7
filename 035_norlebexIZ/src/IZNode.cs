/*
 * Supplies the form for this node, creating it lazily, and fills it with the document's currency
 * and the data stored under IZExtension.Data.
 */
using System.Windows.Forms;

using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;

namespace norlebex.IZ
{
	[NodeAttribute("IZNode", "Interner Zins")]
	public class IZNode : FormNode
	{
		private FormInternerZins m_form;

		public override Control control()
		{
			return m_form ?? (m_form = new FormInternerZins());
		}

		public override void ToForm()
		{
			base.ToForm();
			// Ensures m_form exists before its properties are set.
			control();
			m_form.Currency = m_document.Currency();
			m_form.Data = m_document.Get<IZData>(IZExtension.Data);
		}
	}
}
