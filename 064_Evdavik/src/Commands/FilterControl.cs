/*
 * Keeps a ToolStripDropDown that hosts this control open while either combo box's list is shown:
 * opening a list saves and then clears the host's AutoClose, and closing the list restores the
 * saved value.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Evdavik.Commands
{
	public partial class FilterControl : System.Windows.Forms.UserControl
	{
		public FilterControl() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			comparerBox.Items.Add(ContainsComparerString);
			comparerBox.Items.Add(NotContainsComparerString);
			// Index 0 preselects the "contains" comparer, so comparerBox always starts with a
			// selection.
			comparerBox.SelectedIndex = 0;
		}

		/// <summary>
		/// Shared by both combo boxes; each close restores whatever the most recent open saved.
		/// </summary>
		bool savedAutoClose = false;
		public const string ContainsComparerString = "enthält";
		public const string NotContainsComparerString = "enthält nicht";

		#region UI event handling
		private void columnsBox_DropDown(object sender, System.EventArgs e)
		{
			OnDropDown();
		}

		private void columnsBox_DropDownClosed(object sender, System.EventArgs e)
		{
			OnDropDownClosed();
		}

		private void comparerBox_DropDown(object sender, System.EventArgs e)
		{
			OnDropDown();
		}

		private void comparerBox_DropDownClosed(object sender, System.EventArgs e)
		{
			OnDropDownClosed();
		}

		private void OnDropDown()
		{
			if (Parent == null)
				return;
			// Only a direct ToolStripDropDown parent is handled; under any other parent, both
			// methods do nothing.
			ToolStripDropDown c = Parent as ToolStripDropDown;
			if (c == null)
				return;

			savedAutoClose = c.AutoClose;
			c.AutoClose = false;
		}

		private void OnDropDownClosed()
		{
			if (Parent == null)
				return;
			ToolStripDropDown c = Parent as ToolStripDropDown;
			if (c == null)
				return;

			c.AutoClose = savedAutoClose;
		}
		#endregion
	}
}
