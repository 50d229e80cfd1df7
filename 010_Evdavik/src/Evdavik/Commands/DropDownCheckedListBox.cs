/*
 * Shows a checked list of labeled values in a toolbar drop-down and converts between checked rows
 * and the values behind them. Rows and m_list entries are matched by position, so UpdateClient
 * must run after List changes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Evdavik.Commands
{
	public class DropDownCheckedListBox<T> : DropDownControl
	{
		protected List<KeyValuePair<String, T>> m_list;
		public List<KeyValuePair<String, T>> List
		{
			get { return m_list; }
		}
		public DropDownCheckedListBox()
		{
			m_list = new List<KeyValuePair<String, T>>();
		}
		public void Add(String label, T value)
		{
			m_list.Add(new KeyValuePair<String, T>(label, value));
		}

		#region Client

		protected override void CreateClient()
		{
			m_client = new CheckedListBox()
			{
				CheckOnClick = true,
				IntegralHeight = false
			};
			UpdateClient();
		}

		public void UpdateClient()
		{
			if (m_client == null)
			{
				throw new InvalidProgramException("call to UpdateClient before CreateClient");
			}
			(m_client as CheckedListBox).Items.Clear();
			foreach (KeyValuePair<String, T> entry in m_list)
			{
				(m_client as CheckedListBox).Items.Add(entry.Key);
			}
		}
		public List<T> CheckedItems
		{
			get
			{
				var cb = (CheckedListBox)m_client;
				List<T> all = new List<T>();
				// Checked indices map back through m_list: with entries ("A",1) and ("B",2) and
				// only row B checked, the result is [2].
				foreach(int i in cb.CheckedIndices)
				{
					all.Add(m_list[i].Value);
				}
				return all;
			}
			set
			{
				var cb = (CheckedListBox)m_client;
				for(int i = 0; i < m_list.Count; i++)
				{
					// Checks each row whose value the given list contains, as judged by its
					// Equals; all other rows are unchecked.
					cb.SetItemChecked(i, value.Contains(m_list[i].Value));
				}
			}
		}
		#endregion
	}
}
