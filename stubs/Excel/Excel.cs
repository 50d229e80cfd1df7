// Stand-in for Microsoft Excel's COM automation (Microsoft.Office.Interop.Excel), which cannot be had here.
// Only the members the program calls are present. Instead of a running Excel, each workbook is kept in
// memory as a ClosedXML workbook and written as a real .xlsx file (FullName, in the temp folder) shortly
// after each change, on Save/SaveAs/Quit and when the process ends. Create it with `new Application()`
// (ProgId "Excel.Application").
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
	public enum XlWBATemplate { xlWBATChart = -4109, xlWBATExcel4IntlMacroSheet = 4, xlWBATExcel4MacroSheet = 3, xlWBATWorksheet = -4167 }
	public enum XlBorderWeight { xlHairline = 1, xlMedium = -4138, xlThick = 4, xlThin = 2 }
	public enum XlLineStyle { xlContinuous = 1, xlDash = -4115, xlDashDot = 4, xlDashDotDot = 5, xlDot = -4118, xlDouble = -4119, xlSlantDashDot = 13, xlLineStyleNone = -4142 }
	public enum XlBordersIndex { xlDiagonalDown = 5, xlDiagonalUp = 6, xlEdgeBottom = 9, xlEdgeLeft = 7, xlEdgeRight = 10, xlEdgeTop = 8, xlInsideHorizontal = 12, xlInsideVertical = 11 }
	public enum XlHAlign { xlHAlignCenter = -4108, xlHAlignCenterAcrossSelection = 7, xlHAlignDistributed = -4117, xlHAlignFill = 5, xlHAlignGeneral = 1, xlHAlignJustify = -4130, xlHAlignLeft = -4131, xlHAlignRight = -4152 }
	public enum XlVAlign { xlVAlignBottom = -4107, xlVAlignCenter = -4108, xlVAlignDistributed = -4117, xlVAlignJustify = -4130, xlVAlignTop = -4160 }

	[ProgId("Excel.Application")]
	public class Application
	{
		public Application() { Workbooks = new Workbooks(this); }
		public bool Visible { get; set; }
		public Workbooks Workbooks { get; }
		/// <summary>
		/// Quit here writes every workbook that is not yet saved and then returns. Excel instead
		/// closes and discards unsaved changes (or asks first) and ends its process.
		/// </summary>
		public void Quit()
		{
			foreach (Workbook w in Workbooks) w.Save();
		}
	}

	public class Workbooks : IEnumerable
	{
		static int s_count;
		readonly List<Workbook> m_books = new List<Workbook>();
		internal Workbooks(Application app) { Application = app; }
		public Application Application { get; }
		public int Count => m_books.Count;
		/// <summary>
		/// A name that matches no workbook gives null here, and names are compared
		/// case-sensitively. Excel raises an error for an unknown index.
		/// </summary>
		public Workbook this[object index] => index is string s ? m_books.Find(b => b.Name == s) : m_books[Convert.ToInt32(index) - 1];
		/// <summary>A new workbook with one empty worksheet (the template is ignored).</summary>
		public Workbook Add(object Template = null)
		{
			var wb = new Workbook(this, Path.Combine(Path.GetTempPath(), $"Book{Interlocked.Increment(ref s_count)}_{Guid.NewGuid():N}.xlsx"));
			m_books.Add(wb);
			return wb;
		}
		/// <summary>An existing .xlsx file, read through ClosedXML.</summary>
		public Workbook Open(object Filename)
		{
			string path = Path.GetFullPath(Convert.ToString(Filename));
			var wb = new Workbook(this, path, new XLWorkbook(path));
			m_books.Add(wb);
			return wb;
		}
		public IEnumerator GetEnumerator() => m_books.GetEnumerator();
	}

	public class Workbook
	{
		internal readonly XLWorkbook xl;
		readonly Timer m_timer;
		internal Workbook(Workbooks parent, string fullname) : this(parent, fullname, new XLWorkbook())
		{
			Worksheets.Add();
		}
		internal Workbook(Workbooks parent, string fullname, XLWorkbook book)
		{
			xl = book;
			Application = parent.Application;
			FullName = fullname;
			m_timer = new Timer(_ => Save());
			Worksheets = new Sheets(this);
			foreach (var ws in book.Worksheets) Worksheets.Wrap(ws);
			AppDomain.CurrentDomain.ProcessExit += (s, e) => Save();
		}
		public Application Application { get; }
		public Sheets Worksheets { get; }
		public Sheets Sheets => Worksheets;
		public string FullName { get; private set; }
		public string Name => Path.GetFileName(FullName);
		public bool Saved { get; private set; }

		/// <summary>Marks the workbook changed; it is written half a second after the last change.</summary>
		internal void Changed()
		{
			Saved = false;
			m_timer.Change(500, Timeout.Infinite);
		}
		public void Save()
		{
			lock (xl)
			{
				if (Saved) return;
				xl.SaveAs(FullName);
				Saved = true;
			}
		}
		public void SaveAs(object Filename)
		{
			FullName = Path.GetFullPath(Convert.ToString(Filename));
			Saved = false;
			Save();
		}
		/// <summary>
		/// When SaveChanges is omitted, this stub saves and keeps the workbook in Workbooks. Excel
		/// asks the user when SaveChanges is omitted, and it removes a closed workbook from the
		/// collection.
		/// </summary>
		public void Close(object SaveChanges = null)
		{
			if (SaveChanges == null || Convert.ToBoolean(SaveChanges)) Save();
		}
	}

	public class Sheets : IEnumerable
	{
		readonly List<Worksheet> m_sheets = new List<Worksheet>();
		internal Sheets(Workbook wb) { Parent = wb; }
		public Workbook Parent { get; }
		public int Count => m_sheets.Count;
		/// <summary>A sheet by 1-based number or by name.</summary>
		public dynamic this[object Index] => Index is string s ? m_sheets.Find(w => w.Name == s) : m_sheets[Convert.ToInt32(Index) - 1];
		internal void Wrap(IXLWorksheet x) => m_sheets.Add(new Worksheet(Parent, x));
		/// <summary>
		/// The new sheet is always appended after the last one. Excel's Add with no arguments
		/// inserts it before the active sheet.
		/// </summary>
		public object Add()
		{
			lock (Parent.xl)
			{
				var ws = new Worksheet(Parent, Parent.xl.Worksheets.Add("Sheet" + (m_sheets.Count + 1)));
				m_sheets.Add(ws);
				Parent.Changed();
				return ws;
			}
		}
		public IEnumerator GetEnumerator() => m_sheets.GetEnumerator();
	}

	public class _Worksheet
	{
		internal readonly Workbook wb;
		internal readonly IXLWorksheet xl;
		internal _Worksheet(Workbook wb, IXLWorksheet xl)
		{
			this.wb = wb;
			this.xl = xl;
		}
		public Workbook Parent => wb;
		public string Name
		{
			get => xl.Name;
			set { lock (wb.xl) xl.Name = value; wb.Changed(); }
		}
		/// <summary>All cells of the sheet; index with [row, column] (1-based).</summary>
		public Range Cells => new RangeClass(this, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber);
		/// <summary>Range["A1", "C3"]: cells by A1 address.</summary>
		public RangeIndexer Range => new RangeIndexer(this, 1, 1);
		internal void Edit(Action a)
		{
			lock (wb.xl) a();
			wb.Changed();
		}
	}

	public class Worksheet : _Worksheet
	{
		internal Worksheet(Workbook wb, IXLWorksheet xl) : base(wb, xl) { }
	}

	/// <summary>The indexed property Range[Cell1, Cell2] of a sheet or range (addresses relative to its top left cell).</summary>
	public class RangeIndexer
	{
		readonly _Worksheet ws;
		readonly int row, col;
		internal RangeIndexer(_Worksheet ws, int row, int col)
		{
			this.ws = ws;
			this.row = row;
			this.col = col;
		}
		public Range this[object Cell1, object Cell2 = null]
		{
			get
			{
				if ((Cell2 == null || Cell2 is System.Reflection.Missing) && Cell1 is string t && t.Contains(":"))
				{
					Cell1 = t.Substring(0, t.IndexOf(':'));
					Cell2 = t.Substring(t.IndexOf(':') + 1);
				}
				var a = XLAddress(Cell1);
				var b = Cell2 == null || Cell2 is System.Reflection.Missing ? a : XLAddress(Cell2);
				return new RangeClass(ws, row - 1 + Math.Min(a.row, b.row), col - 1 + Math.Min(a.col, b.col), row - 1 + Math.Max(a.row, b.row), col - 1 + Math.Max(a.col, b.col));
			}
		}
		static (int row, int col) XLAddress(object cell)
		{
			if (cell is RangeClass r) return (r.r1, r.c1);
			string t = Convert.ToString(cell).Replace("$", "").ToUpperInvariant();
			int i = 0, c = 0;
			while (i < t.Length && char.IsLetter(t[i])) c = c * 26 + (t[i++] - 'A' + 1);
			return (int.Parse(t.Substring(i), CultureInfo.InvariantCulture), c);
		}
	}

	public interface Range : IEnumerable
	{
		Worksheet Worksheet { get; }
		int Row { get; }
		int Column { get; }
		Range Cells { get; }
		Range Rows { get; }
		Range Columns { get; }
		int Count { get; }
		dynamic this[object RowIndex, object ColumnIndex = null] { get; }
		RangeIndexer Range { get; }
		Range get_Range(object Cell1, object Cell2 = null);
		dynamic Width { get; }
		dynamic ColumnWidth { get; set; }
		dynamic RowHeight { get; set; }
		dynamic WrapText { get; set; }
		object AutoFit();
		object Merge(object Across = null);
		dynamic NumberFormat { get; set; }
		dynamic HorizontalAlignment { get; set; }
		dynamic VerticalAlignment { get; set; }
		dynamic FormulaR1C1 { get; set; }
		dynamic Value2 { get; set; }
		dynamic Value { get; set; }
		string Text { get; }
		Borders Borders { get; }
		Font Font { get; }
		Interior Interior { get; }
	}

	public class RangeClass : Range
	{
		internal readonly _Worksheet ws;
		internal readonly int r1, c1, r2, c2;
		internal RangeClass(_Worksheet ws, int r1, int c1, int r2, int c2)
		{
			this.ws = ws;
			this.r1 = r1;
			this.c1 = c1;
			this.r2 = r2;
			this.c2 = c2;
		}
		IXLRange X => ws.xl.Range(r1, c1, r2, c2);
		IEnumerable<IXLCell> AllCells()
		{
			for (int r = r1; r <= r2; r++)
				for (int c = c1; c <= c2; c++)
					yield return ws.xl.Cell(r, c);
		}

		public Worksheet Worksheet => (Worksheet)ws;
		public int Row => r1;
		public int Column => c1;
		public Range Cells => this;
		// Rows and Columns are the same cells, counted by rows or by columns.
		int m_count;
		public Range Rows => new RangeClass(ws, r1, c1, r2, c2) { m_count = 1 };
		public Range Columns => new RangeClass(ws, r1, c1, r2, c2) { m_count = 2 };
		public int Count => m_count == 1 ? r2 - r1 + 1 : m_count == 2 ? c2 - c1 + 1 : (r2 - r1 + 1) * (c2 - c1 + 1);
		/// <summary>The cell at [row, column] counted from this range's top left cell (1-based).</summary>
		public dynamic this[object RowIndex, object ColumnIndex = null]
		{
			get
			{
				int r = r1 + Convert.ToInt32(RowIndex) - 1, c = c1 + (ColumnIndex == null ? 0 : Convert.ToInt32(ColumnIndex) - 1);
				return new RangeClass(ws, r, c, r, c);
			}
		}
		public RangeIndexer Range => new RangeIndexer(ws, r1, c1);
		public Range get_Range(object Cell1, object Cell2 = null) => Range[Cell1, Cell2];

		/// <summary>Width in points (a character of column width is about 5.7 points, as in Excel's default font).</summary>
		public dynamic Width
		{
			get
			{
				double w = 0;
				for (int c = c1; c <= c2 && c <= c1 + 255; c++) w += ws.xl.Column(c).Width * 48 / 8.43;
				return w;
			}
		}
		public dynamic ColumnWidth
		{
			get => ws.xl.Column(c1).Width;
			set { double w = Convert.ToDouble(value); ws.Edit(() => { for (int c = c1; c <= c2; c++) ws.xl.Column(c).Width = w; }); }
		}
		public dynamic RowHeight
		{
			get => ws.xl.Row(r1).Height;
			set { double h = Convert.ToDouble(value); ws.Edit(() => { for (int r = r1; r <= r2; r++) ws.xl.Row(r).Height = h; }); }
		}
		public dynamic WrapText
		{
			get => X.Style.Alignment.WrapText;
			set { bool b = Convert.ToBoolean(value); ws.Edit(() => X.Style.Alignment.WrapText = b); }
		}
		/// <summary>
		/// Only the row heights of the range are fitted, even on a Columns range. Excel fits the
		/// column widths when AutoFit is called on columns.
		/// </summary>
		public object AutoFit()
		{
			ws.Edit(() =>
			{
				// Measuring needs fonts; where none can be measured the heights stay as they are.
				try { ws.xl.Rows(r1, r2).AdjustToContents(); } catch (Exception) { }
			});
			return true;
		}
		/// <summary>
		/// Across is ignored, so the whole block becomes one merged cell. Excel merges each row
		/// separately when Across is true.
		/// </summary>
		public object Merge(object Across = null)
		{
			ws.Edit(() => X.Merge());
			return null;
		}
		public dynamic NumberFormat
		{
			get => X.FirstCell().Style.NumberFormat.Format;
			set { string f = Convert.ToString(value); ws.Edit(() => X.Style.NumberFormat.Format = f); }
		}
		public dynamic HorizontalAlignment
		{
			// Reading HorizontalAlignment gives null here, while Excel gives the cell's alignment
			// constant. On writing, Distributed, Fill and CenterAcrossSelection all become
			// General.
			get => null;
			set
			{
				if (value == null) return;
				XLAlignmentHorizontalValues h;
				switch ((XlHAlign)Convert.ToInt32(value))
				{
					case XlHAlign.xlHAlignLeft: h = XLAlignmentHorizontalValues.Left; break;
					case XlHAlign.xlHAlignRight: h = XLAlignmentHorizontalValues.Right; break;
					case XlHAlign.xlHAlignCenter: h = XLAlignmentHorizontalValues.Center; break;
					case XlHAlign.xlHAlignJustify: h = XLAlignmentHorizontalValues.Justify; break;
					default: h = XLAlignmentHorizontalValues.General; break;
				}
				ws.Edit(() => X.Style.Alignment.Horizontal = h);
			}
		}
		public dynamic VerticalAlignment
		{
			get => null;
			set
			{
				// Reading VerticalAlignment gives null. On writing, Justify and Distributed become
				// Bottom, unlike Excel, which keeps them.
				if (value == null) return;
				XLAlignmentVerticalValues v;
				switch ((XlVAlign)Convert.ToInt32(value))
				{
					case XlVAlign.xlVAlignTop: v = XLAlignmentVerticalValues.Top; break;
					case XlVAlign.xlVAlignCenter: v = XLAlignmentVerticalValues.Center; break;
					default: v = XLAlignmentVerticalValues.Bottom; break;
				}
				ws.Edit(() => X.Style.Alignment.Vertical = v);
			}
		}

		/// <summary>
		/// Writes a value as Excel takes typed input: numbers, dates and booleans as such, "=..." as an R1C1 formula,
		/// "'..." as text, other text as a number where it reads as one in the current culture.
		/// </summary>
		public dynamic FormulaR1C1
		{
			get => X.FirstCell().HasFormula ? "=" + X.FirstCell().FormulaR1C1 : (object)X.FirstCell().Value.ToString();
			set { object v = value; ws.Edit(() => { foreach (IXLCell c in AllCells()) Write(c, v); }); }
		}
		public dynamic Value2
		{
			get
			{
				XLCellValue v = ws.xl.Cell(r1, c1).Value;
				if (v.IsBlank) return null;
				if (v.IsNumber) return v.GetNumber();
				if (v.IsBoolean) return v.GetBoolean();
				if (v.IsDateTime) return v.GetDateTime().ToOADate();
				return v.ToString();
			}
			set => FormulaR1C1 = value;
		}
		/// <summary>
		/// Reading Value gives the same as Value2, so a date comes back as an OLE Automation
		/// number. Excel returns a DateTime from Value.
		/// </summary>
		public dynamic Value { get => Value2; set => FormulaR1C1 = value; }
		public string Text => ws.xl.Cell(r1, c1).GetFormattedString();

		static void Write(IXLCell c, object v)
		{
			switch (v)
			{
				case null: c.Clear(XLClearOptions.Contents); break;
				case string s when s.StartsWith("'"): c.SetValue(s.Substring(1)); break;
				case string s when s.StartsWith("=") && s.Length > 1: c.FormulaR1C1 = s.Substring(1); break;
				case string s:
					if (double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out double d)) c.SetValue(d);
					else c.SetValue(s);
					break;
				case bool b: c.SetValue(b); break;
				case DateTime t: c.SetValue(t); break;
				case IConvertible n when !(v is char): c.SetValue(Convert.ToDouble(n, CultureInfo.InvariantCulture)); break;
				default: c.SetValue(v.ToString()); break;
			}
		}

		public Borders Borders => new Borders(this);
		public Font Font => new Font(this);
		public Interior Interior => new Interior(this);

		internal void Style(Action<IXLStyle> a) => ws.Edit(() => a(X.Style));
		internal void Edge(XlBordersIndex edge, Action<IXLBorder> a)
		{
			ws.Edit(() =>
			{
				switch (edge)
				{
					case XlBordersIndex.xlEdgeLeft: a(X.FirstColumn().Style.Border); break;
					case XlBordersIndex.xlEdgeRight: a(X.LastColumn().Style.Border); break;
					case XlBordersIndex.xlEdgeTop: a(X.FirstRow().Style.Border); break;
					case XlBordersIndex.xlEdgeBottom: a(X.LastRow().Style.Border); break;
					default: a(X.Style.Border); break;
				}
			});
		}
		internal static XLColor ToColor(object v)
		{
			int c = Convert.ToInt32(v);
			return XLColor.FromArgb(c & 0xFF, (c >> 8) & 0xFF, (c >> 16) & 0xFF);
		}

		public IEnumerator GetEnumerator()
		{
			for (int r = r1; r <= r2; r++)
				for (int c = c1; c <= c2; c++)
					yield return new RangeClass(ws, r, c, r, c);
		}
	}

	public class Borders
	{
		readonly RangeClass m_range;
		internal Borders(RangeClass r) { m_range = r; }
		public Border this[XlBordersIndex Index] => new Border(m_range, Index);
	}

	/// <summary>One edge of a range; line style and weight are kept until both are known (Excel sets them one by one).</summary>
	public class Border
	{
		readonly RangeClass m_range;
		readonly XlBordersIndex m_edge;
		object m_style = XlLineStyle.xlContinuous, m_weight = XlBorderWeight.xlThin;
		internal Border(RangeClass r, XlBordersIndex edge)
		{
			m_range = r;
			m_edge = edge;
		}
		void Apply()
		{
			XLBorderStyleValues s;
			var w = m_weight == null ? XlBorderWeight.xlThin : (XlBorderWeight)Convert.ToInt32(m_weight);
			switch ((XlLineStyle)Convert.ToInt32(m_style ?? XlLineStyle.xlContinuous))
			{
				case XlLineStyle.xlLineStyleNone: s = XLBorderStyleValues.None; break;
				case XlLineStyle.xlDash: s = w == XlBorderWeight.xlMedium || w == XlBorderWeight.xlThick ? XLBorderStyleValues.MediumDashed : XLBorderStyleValues.Dashed; break;
				case XlLineStyle.xlDashDot: s = w == XlBorderWeight.xlMedium || w == XlBorderWeight.xlThick ? XLBorderStyleValues.MediumDashDot : XLBorderStyleValues.DashDot; break;
				case XlLineStyle.xlDashDotDot: s = w == XlBorderWeight.xlMedium || w == XlBorderWeight.xlThick ? XLBorderStyleValues.MediumDashDotDot : XLBorderStyleValues.DashDotDot; break;
				case XlLineStyle.xlDot: s = XLBorderStyleValues.Dotted; break;
				case XlLineStyle.xlDouble: s = XLBorderStyleValues.Double; break;
				default:
					s = w == XlBorderWeight.xlHairline ? XLBorderStyleValues.Hair : w == XlBorderWeight.xlMedium ? XLBorderStyleValues.Medium : w == XlBorderWeight.xlThick ? XLBorderStyleValues.Thick : XLBorderStyleValues.Thin;
					break;
			}
			m_range.Edge(m_edge, b =>
			{
				// For the inside and diagonal indexes no side is set, so those borders stay as
				// they were. Excel draws them.
				switch (m_edge)
				{
					case XlBordersIndex.xlEdgeLeft: b.LeftBorder = s; break;
					case XlBordersIndex.xlEdgeRight: b.RightBorder = s; break;
					case XlBordersIndex.xlEdgeTop: b.TopBorder = s; break;
					case XlBordersIndex.xlEdgeBottom: b.BottomBorder = s; break;
				}
			});
		}
		public dynamic LineStyle { get => m_style; set { m_style = value; Apply(); } }
		public dynamic Weight { get => m_weight; set { m_weight = value; Apply(); } }
		public dynamic Color
		{
			get => null;
			set
			{
				XLColor c = RangeClass.ToColor(value);
				m_range.Edge(m_edge, b =>
				{
					switch (m_edge)
					{
						case XlBordersIndex.xlEdgeLeft: b.LeftBorderColor = c; break;
						case XlBordersIndex.xlEdgeRight: b.RightBorderColor = c; break;
						case XlBordersIndex.xlEdgeTop: b.TopBorderColor = c; break;
						case XlBordersIndex.xlEdgeBottom: b.BottomBorderColor = c; break;
					}
				});
			}
		}
	}

	public class Font
	{
		readonly RangeClass m_range;
		internal Font(RangeClass r) { m_range = r; }
		/// <summary>
		/// Every Font getter here gives null. Excel returns the font's current name, size, color,
		/// bold, italic and underline.
		/// </summary>
		public dynamic Name { get => null; set { string n = Convert.ToString(value); m_range.Style(s => s.Font.FontName = n); } }
		public dynamic Size { get => null; set { double d = Convert.ToDouble(value); m_range.Style(s => s.Font.FontSize = d); } }
		public dynamic Color { get => null; set { XLColor c = RangeClass.ToColor(value); m_range.Style(s => s.Font.FontColor = c); } }
		public dynamic Bold { get => null; set { bool b = Convert.ToBoolean(value); m_range.Style(s => s.Font.Bold = b); } }
		public dynamic Italic { get => null; set { bool b = Convert.ToBoolean(value); m_range.Style(s => s.Font.Italic = b); } }
		public dynamic Underline
		{
			get => null;
			// Every underline constant other than xlUnderlineStyleNone becomes a single underline.
			// Excel also has double and accounting underlines.
			set { bool b = value is bool x ? x : Convert.ToInt32(value) != -4142; m_range.Style(s => s.Font.Underline = b ? XLFontUnderlineValues.Single : XLFontUnderlineValues.None); }
		}
	}

	public class Interior
	{
		readonly RangeClass m_range;
		internal Interior(RangeClass r) { m_range = r; }
		public dynamic Color { get => null; set { XLColor c = RangeClass.ToColor(value); m_range.Style(s => s.Fill.BackgroundColor = c); } }
	}
}
