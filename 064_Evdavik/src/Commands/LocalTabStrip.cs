using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

namespace Evdavik.Commands
{
	/// <summary>
	/// General purpose ToolStrip for tables.
	/// </summary>
	public partial class LocalTabStrip : ToolStrip
	{
		private ToolStripButton ButtonOptions;
		private ToolStripDropDownButton ButtonColumns;
		private ToolStripDropDownButton ButtonFilter;

		public event System.EventHandler OptionsClick;

		public LocalTabStrip()
		{
			BackColor = Color.Transparent;
			GripStyle = ToolStripGripStyle.Hidden;
			Location = new Point(0, 0);
			Name = "LocalTabStrip";
			Size = new Size(200, 25);
			TabIndex = 1;
			Text = "ToolStrip1";

			ButtonOptions = new ToolStripButton();
			ButtonOptions.DisplayStyle = ToolStripItemDisplayStyle.Image;
			ButtonOptions.Image = BasicApp.Properties.Resources.services;
			ButtonOptions.ImageTransparentColor = Color.Black;
			ButtonOptions.Name = "ButtonOptions";
			ButtonOptions.Size = new Size(23, 22);
			ButtonOptions.Click += ButtonOptions_Click;

			ButtonColumns = new ToolStripDropDownButton();
			ButtonColumns.DisplayStyle = ToolStripItemDisplayStyle.Image;
			ButtonColumns.Image = BasicApp.Properties.Resources.Table;
			ButtonColumns.ImageTransparentColor = Color.Magenta;
			ButtonColumns.Name = "ButtonTable";
			ButtonColumns.Size = new Size(23, 22);
			ButtonColumns.Text = "ButtonTable";
			ButtonColumns.ToolTipText = "Spalten auswählen";

			ButtonFilter = new ToolStripDropDownButton();
			ButtonFilter.DisplayStyle = ToolStripItemDisplayStyle.Image;
			ButtonFilter.Image = BasicApp.Properties.Resources.Filter;
			ButtonFilter.ImageTransparentColor = Color.Magenta;
			ButtonFilter.Name = "ButtonFilter";
			ButtonFilter.Size = new Size(23, 22);
			ButtonFilter.Text = "ButtonFilter";
			ButtonFilter.ToolTipText = "Zeilen filtern";

			Items.AddRange(new ToolStripItem[] {
				ButtonOptions,
				ButtonColumns,
				ButtonFilter
			});

			m_columnsDropDown = new DropDownCheckedListBox<string>();
			m_columnsDropDown.SetButton(ButtonColumns);
			m_columnsDropDown.DropDownOpening += OnColumnsOpening;
			m_columnsDropDown.DropDownClosed += OnColumnsClosed;

			m_filter = new DropDownFilter();
			m_filter.SetButton(ButtonFilter);
			m_filter.DropDownOpening += OnFilterOpening;
			m_filter.DropDownClosed += OnFilterClosed;
			FilterVisible = false;
		}

		private DropDownCheckedListBox<string> m_columnsDropDown;
		private DropDownFilter m_filter;

		/// <summary>
		/// add columns to the Column drop down
		/// </summary>
		/// <param name="columns">Collection of ColumnDefinitions</param>
		public void AddColumns(IEnumerable<ColumnDefinition> columns)
		{
			foreach(ColumnDefinition cd in columns)
				if(cd.label != null)
					m_columnsDropDown.Add(cd.label.ToString(), cd.name);
			m_columnsDropDown.UpdateClient();
		}

		/// <summary>
		/// Add a single columen to the Columns drop down
		/// </summary>
		/// <param name="cd">ColumnDefinition</param>
		public void AddColumn(ColumnDefinition cd)
		{
			if(cd.label != null)
			{
				m_columnsDropDown.Add(cd.label.ToString(), cd.name);
				m_columnsDropDown.UpdateClient();
			}
		}

		/// <summary>
		/// Add a columnt to the filter box
		/// </summary>
		/// <param name="cd">ColumnDefinition</param>
		public void AddFilterColumn(ColumnDefinition cd)
		{
			if(cd.label != null)
			{
				m_filter.Add(cd.name, cd.label.ToString());
				m_filter.UpdateClient();
			}
		}

		/// <summary>
		/// Remove all items from the columns drop down
		/// </summary>
		public void ClearColumns()
		{
			m_columnsDropDown.List.Clear();
		}

		/// <summary>
		/// Visibility of the options button
		/// </summary>
		public bool OptionsVisible
		{
			get
			{
				return ButtonOptions.Visible;
			}
			set
			{
				ButtonOptions.Visible = value;
			}
		}

		/// <summary>
		/// Visibility of the columns drop down
		/// </summary>
		public bool TableVisible
		{
			get
			{
				return ButtonColumns.Visible;
			}
			set
			{
				ButtonColumns.Visible = value;
			}
		}

		/// <summary>
		/// Visibility of the filter drop down
		/// </summary>
		public bool FilterVisible
		{
			get
			{
				return ButtonFilter.Visible;
			}
			set
			{
				ButtonFilter.Visible = value;
			}
		}

		/// <summary>
		/// User settings object
		/// </summary>
		public UserSettings Settings { get; set; }

		/// <summary>
		/// opening Test drop down, check member
		/// </summary>
		protected void OnColumnsOpening(object sender, System.EventArgs e)
		{
			if(Settings != null)
				m_columnsDropDown.CheckedItems = new List<string>(Settings.checkedcolumns);
		}

		/// <summary>
		/// test drop down closor, get members
		/// </summary>
		protected void OnColumnsClosed(object sender, System.EventArgs e)
		{
			if(Settings != null)
				Settings.checkedcolumns = m_columnsDropDown.CheckedItems.ToArray();
		}

		/// <summary>
		/// Filter drop down opening. Put member's filter in thefilter box
		/// </summary>
		protected void OnFilterOpening(object sender, System.EventArgs e)
		{
			if(Settings != null)
				m_filter.Filter = Settings.Filter;
		}

		/// <summary>
		/// filter drop down closing. Put Filter into member
		/// </summary>
		protected void OnFilterClosed(object sender, System.EventArgs e)
		{
			if(Settings != null)
				Settings.Filter = m_filter.Filter;
		}

		public FilterContent Filter
		{
			get
			{
				return m_filter.Filter;
			}
			set
			{
				m_filter.Filter = value;
			}
		}
	
		private void ButtonOptions_Click(object sender, System.EventArgs e)
		{
			OptionsClick?.Invoke(this, e);
		}
	}
}
