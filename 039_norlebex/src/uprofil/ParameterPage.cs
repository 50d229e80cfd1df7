using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Properties;

namespace norlebex.uprofil
{
	/// <summary>
	/// Options page of the planning parameters: the parameter input form bound to the document's
	/// parameters; OK and Apply write the input back.
	/// </summary>
	public class ParameterPage : UserControl
	{
		readonly Forms.ParameterInput m_input = new Forms.ParameterInput { Dock = DockStyle.Fill, AutoScroll = true };
		readonly Transferer m_transfer;

		public ParameterPage(IFormOptions form, PropertyProvider parameter, INumberConvertible<double> currency)
		{
			Controls.Add(m_input);
			m_input.Data = new Forms.Input.InputData(parameter);
			m_input.SetCurrency(currency);
			m_transfer = new Transferer(m_input);
			m_input.CreateTransferers(m_transfer, new Forms.Input.PropertyTransfer(parameter)); // the template's members, as PlanInput binds them
			m_transfer.DataToForm();
			form.ApplyClicked += ok => m_transfer.FormToData();
		}
	}
}
