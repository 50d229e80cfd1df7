/*
 * Lets a user pick a column, a text, and a "contains" or "does not contain" choice in a drop-down,
 * and converts that selection to and from FilterContent. The columns are listed as FilterColumn
 * entries, shown by label and matched by id.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Evdavik.Commands
{
	public class FilterColumn
	{
		public String id;
		public String label;

		public override string ToString()
		{
			return label;
		}
	}

	public class FilterContent
	{
		public string column;
		public string content;
		public bool notContainsComparison;

		/// <summary>
		/// A filter needs both a column and a text; if either is missing, the filter is empty.
		/// </summary>
		public bool IsEmpty =>
			String.IsNullOrEmpty(column) || String.IsNullOrEmpty(content);
	}
	
	public class DropDownFilter : DropDownControl
	{
		public DropDownFilter()
		{
			m_list = new List<FilterColumn>();
		}
		public void Add(string key, string description)
		{
			FilterColumn c = new FilterColumn()
			{
				id = key,
				label = description
			};
			m_list.Add(c);
		}
		protected List<FilterColumn> m_list;

		#region Client
		protected override void CreateClient()
		{
			FilterControl fc = new FilterControl();
			m_client = fc;
			UpdateClient();
		}
		private FilterControl FC => m_client as FilterControl;

		public void UpdateClient()
		{
			if (m_client == null)
			{
				throw new InvalidProgramException("call to UpdateClient before CreateClient");
			}
			FC.columnsBox.Items.Clear();
			foreach (FilterColumn fc in m_list)
			{
				FC.columnsBox.Items.Add(fc);
			}
		}
		/// <summary>
		/// Null while no column is selected. The comparison is negated only when the comparer box
		/// reads exactly "enthält nicht".
		/// </summary>
		public FilterContent Filter
		{
			get
			{
				if (FC.columnsBox.SelectedItem == null)
				{
					return null;
				}
				FilterColumn c = (FilterColumn)FC.columnsBox.SelectedItem;
				return new FilterContent()
				{
					column = c.id,
					content = FC.filterBox.Text,
					notContainsComparison = FC.comparerBox.Text == "enthält nicht"
				};
			}
			// Selects the column whose id equals value.column ignoring case, so "Name" matches id
			// "name". A null value or an unknown column clears the selection and the text, but
			// leaves the comparer box as it is.
			set
			{
				if (value != null)
				{
					foreach (FilterColumn c in FC.columnsBox.Items)
					{
						if(String.Equals(c.id, value.column, StringComparison.OrdinalIgnoreCase))
						{
							FC.columnsBox.SelectedItem = c;
							FC.filterBox.Text = value.content;
							FC.comparerBox.Text = value.notContainsComparison ? "enthält nicht" : "enthält";
							return;
						}
					}
				}
				FC.columnsBox.SelectedItem = null;
				FC.filterBox.Text = String.Empty; 
			}
		}
		#endregion
	}
}
