using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Evdavik.Elements.Table;

namespace RowSet
{
	/// <summary>
	/// One column of a RowsetFormatter: the member MemberName of RowType, shown under heading.
	/// </summary>
	public class ColumnDescription
	{
		public Type RowType;
		public string MemberName;
		public string heading;
		public int width = 80;
		public object format;
		public ContentAlignment align = ContentAlignment.TopLeft;
		public CellEditor editor;

		MemberInfo Member
		{
			get { return MemberName == null ? null : (MemberInfo)RowType.GetProperty(MemberName) ?? (MemberInfo)RowType.GetField(MemberName) ?? RowType.GetMethod(MemberName, Type.EmptyTypes); }
		}
		/// <summary>A column without member (filled by an overridden SetLine) holds any value.</summary>
		public Type ValueType
		{
			get { var m = Member; return m is PropertyInfo p ? p.PropertyType : m is FieldInfo f ? f.FieldType : m is MethodInfo g ? g.ReturnType : typeof(object); }
		}
		/// <summary>A property without setter, or a method (a computed value), is shown but not written back.</summary>
		public bool bReadOnly
		{
			get { var m = Member; return m is PropertyInfo p && !p.CanWrite || m is MethodInfo; }
		}
		public object get_Value(object row)
		{
			var m = Member;
			return m is PropertyInfo p ? p.GetValue(row, null) : m is MethodInfo g ? g.Invoke(row, null) : ((FieldInfo)m).GetValue(row);
		}
		public void set_Value(object row, object value)
		{
			Type t = ValueType;
			if (value != null && !t.IsInstanceOfType(value)) value = Convert.ChangeType(value, t);
			var m = Member;
			if (m is PropertyInfo p) p.SetValue(row, value, null); else ((FieldInfo)m).SetValue(row, value);
		}
	}

	/// <summary>
	/// Shows the rows of an IRowset in a HeadedTable, one row a line and one ColumnDescription a
	/// column, writes edits back into the rows and carries out the TableTools buttons on the rowset.
	/// m_topmargin and m_bottommargin are extra matrix rows above and below the data (e.g. a totals row).
	/// </summary>
	public class RowsetFormatter<T>
	{
		protected IRowset<T> m_rs;
		protected HeadedTable m_ht;
		protected TableTools m_tb;
		protected ColumnDescription[] m_cd;
		protected int m_topmargin;
		protected int m_bottommargin;
		protected FullTableMatrix m_matrix;
		bool m_updating;

		public RowsetFormatter(IRowset<T> rs, HeadedTable ht, TableTools tb)
		{
			m_rs = rs;
			m_ht = ht;
			m_tb = tb;
			if (tb != null) tb.ButtonClick += OnButtonClick;
		}

		public IRowset<T> Rowset { get { return m_rs; } }
		public FullTableMatrix matrix { get { return m_matrix; } }

		/// <summary>Builds the matrix with the given number of rows (data rows plus margins) and fills it.</summary>
		protected void MatrixSetup(ColumnDescription[] cd, int rows)
		{
			m_cd = cd;
			var types = new Type[cd.Length];
			for (int i = 0; i < cd.Length; i++) types[i] = cd[i].ValueType;
			m_matrix = new FullTableMatrix(rows, types);
			for (int i = 0; i < cd.Length; i++)
			{
				Column c = m_matrix.Column[i];
				c.name = cd[i].heading;
				c.width = cd[i].width;
				c.FormatString = cd[i].format as Evdavik.Formatting.INumberConvertible<double>;
				c.align = cd[i].align;
				if (cd[i].editor != null) m_matrix.ColumnEditor[i] = cd[i].editor;
			}
			m_matrix.CellChanged += OnCellChanged;
			SetData();
			if (m_ht != null) m_ht.matrix = m_matrix; // the view shows it, the headers take its rows and columns
		}

		/// <summary>Writes every row of the rowset into the matrix.</summary>
		public void SetData()
		{
			m_updating = true;
			try
			{
				int rows = m_rs.Count + m_topmargin + m_bottommargin;
				if (m_matrix.Rows != rows) m_matrix.Reinitialize(rows, false);
				for (int i = 0; i < m_rs.Count; i++) SetLine(i, m_rs[i]);
				for (int r = 0; r < m_matrix.Rows; r++) FormatRow(r);
				UpdateMargin(0, 1);
			}
			finally { m_updating = false; }
		}

		/// <summary>Writes the matrix back into every row of the rowset.</summary>
		public void GetData()
		{
			for (int i = 0; i < m_rs.Count; i++) GetLine(i, m_rs[i]);
		}

		public virtual void SetLine(int line, object b)
		{
			for (int i = 0; i < m_cd.Length; i++) m_matrix[line + m_topmargin, i].Value = m_cd[i].get_Value(b);
		}

		public virtual void GetLine(int line, object b)
		{
			for (int i = 0; i < m_cd.Length; i++)
				if (!m_cd[i].bReadOnly) m_cd[i].set_Value(b, m_matrix[line + m_topmargin, i].Value);
		}

		/// <summary>Sets the read-only state of the cells of a matrix row.</summary>
		public virtual void FormatRow(int line)
		{
			for (int i = 0; i < m_cd.Length; i++)
				if (m_cd[i].bReadOnly) m_matrix[line, i].ReadOnly = true;
		}

		/// <summary>Called after a cell was edited, to update the margin rows.</summary>
		public virtual void UpdateMargin(int row, int column) { }

		void OnCellChanged(BaseTableMatrix.CellChangedArgs c)
		{
			if (m_updating || c.prop != CellProp.value) return;
			int line = c.row - m_topmargin;
			if (line < 0 || line >= m_rs.Count) return;
			m_updating = true;
			try
			{
				GetLine(line, m_rs[line]);
				SetLine(line, m_rs[line]);
				FormatRow(c.row);
				UpdateMargin(c.row, c.column);
			}
			finally { m_updating = false; }
		}

		void OnButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			int line = (m_ht != null ? m_ht.table.CellFocus.Y : m_rs.Count - 1) - m_topmargin;
			bool inside = line >= 0 && line < m_rs.Count;
			GetData();
			switch (e.Button.Tag as string)
			{
				case "AddLine": m_rs.InsertAt(m_rs.Count); break;
				case "InsertBefore": m_rs.InsertAt(inside ? line : 0); break;
				case "InsertAfter": m_rs.InsertAt(inside ? line + 1 : m_rs.Count); break;
				case "DeleteLine": if (inside) m_rs.RemoveAt(line); break;
				case "MoveUp": if (inside && line > 0) m_rs.Swap(line, line - 1); break;
				case "MoveDown": if (inside && line < m_rs.Count - 1) m_rs.Swap(line, line + 1); break;
			}
			SetData();
			m_ht?.Invalidate(true);
		}
	}
}
