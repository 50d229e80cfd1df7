using System.Windows.Forms;

namespace Evdavik.BaseCtrl
{
	/// <summary>Selecting a stored index in a combo box (012's charts restore the user's choice).</summary>
	public static class CBoxSelection
	{
		/// <summary>Selects index when the box has it, else defaultIndex (or nothing when that is out of range too).</summary>
		public static void SetIndex(ComboBox box, int index, int defaultIndex = 0)
		{
			if (index >= 0 && index < box.Items.Count) box.SelectedIndex = index;
			else box.SelectedIndex = defaultIndex >= 0 && defaultIndex < box.Items.Count ? defaultIndex : -1;
		}
	}
}
