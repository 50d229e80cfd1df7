/*
 * Declares contracts for controls bound to a named JAMember with a currency and a label. Plan
 * controls also expose a Vorgabe control and a percent update, plus events that ask to push data
 * to the form or to modify a member with a new value.
 */
using Evdavik;
//using Evdavik.Export;
using Evdavik.Formatting;
using Evdavik.Properties;
using Evdavik.BaseCtrl;
using Evdavik.TransferItems;
using teldarel.data;
using System.Windows.Forms;

namespace norlebex.uprofil
{
	public interface IJAControl : IFormAlign
	{
		INumberConvertible<double> Currency { get; set; }
		Control ErrorControl { get; }
		string JAMember { get; set; }
		string Label { get; set; }
		TransferItem CreateTransfer(object container);
		Control ToControl();
	}

	public interface IPlanControl : IJAControl, IFormAlign
	{
		event ForceDataToFormEventHandler ForceDataToForm;
		event ForceModifyMemberEventHandler ForceModifyMember;

		Control VorgabeControl { get; }
		void UpdatePercent();
		delegate void ForceDataToFormEventHandler(IPlanControl sender);
		delegate void ForceModifyMemberEventHandler(IPlanControl sender,
			string jamember, double newvalue);
	}
}
