using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Evdavik.BaseCtrl
{
	/// <summary>
	/// A grid bound to a list whose new row adds one item as .NET's does (used by the grids of 037, 043 and 049; the Telerik stand-in's
	/// RadGridView does the same). Mono's grid adds an item when the current cell enters the new row, then takes that item's row for
	/// its new row and adds another (also at a click into another cell of it), moves to its first cell, cancels an item typed into
	/// when it moves on to its next new row, and keeps an item left untouched. Here one item is added, in the cell clicked; a
	/// committed cell ends its adding; the new row's item left untouched (for another row, or another control) is dropped.
	/// </summary>
	public class NewRowGrid : DataGridView
	{
		static readonly bool mono = Type.GetType("Mono.Runtime") != null;
		bool m_adding;
		int m_target = -1; // the row the current cell moves to

		CurrencyManager Manager => DataSource == null ? null : BindingContext?[DataSource, DataMember] as CurrencyManager;

		protected override void OnUserAddedRow(DataGridViewRowEventArgs e)
		{
			var cm = Manager;
			if (mono && (m_adding || cm != null && NewRowIndex < cm.Count)) return; // the new row's item is added already
			int col = CurrentCellAddress.X;
			m_adding = true;
			try { base.OnUserAddedRow(e); }
			finally { m_adding = false; }
			if (mono && col >= 0 && CurrentCell != null && CurrentCellAddress.X != col) CurrentCell = Rows[CurrentCellAddress.Y].Cells[col];
		}

		protected override bool SetCurrentCellAddressCore(int columnIndex, int rowIndex, bool setAnchorCellAddress, bool validateCurrentCell, bool throughMouseClick)
		{
			int t = m_target;
			// Mono cancels the new row's item when an unedited cell of it is left, also for another cell of the row (whose dropped cell it then enters and throws); DropNew drops it when the row is left
			if (mono && rowIndex == CurrentCellAddress.Y) typeof(DataGridView).GetField("new_row_editing", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(this, false);
			m_target = rowIndex;
			try { return base.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick); }
			finally { m_target = t; }
		}

		protected override void OnCellEndEdit(DataGridViewCellEventArgs e)
		{
			base.OnCellEndEdit(e);
			if (mono) Manager?.EndCurrentEdit();
		}

		protected override void OnRowLeave(DataGridViewCellEventArgs e)
		{
			base.OnRowLeave(e);
			if (e.RowIndex != m_target) DropNew();
		}

		protected override void OnLeave(EventArgs e)
		{
			base.OnLeave(e);
			DropNew();
		}

		/// <summary>Drops the item of the new row while it is being added (the list's last); Mono's grid then shows its new row again.</summary>
		void DropNew()
		{
			var cm = Manager;
			if (!mono || m_adding || cm == null || cm.Count == 0 || !(cm.List is ICancelAddNew list)) return;
			int n = cm.Count;
			list.CancelNew(n - 1);
			if (cm.Count == n) return;
			AllowUserToAddRows = false;
			AllowUserToAddRows = true;
		}
	}
}
