using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Drawing;
using System.Drawing.Printing;
using Excel = Microsoft.Office.Interop.Excel;	// Excel access
using System.IO;
using teldarel.common;

namespace Evdavik.Elements.Table
{
	/// <summary>
	/// base class of TableDef, TableRow, TableCell
	/// properties are inherited
	/// (set properties in the table, all rows and cells take the property)
	/// </summary>
	public abstract class TableItem
	{
		/// <summary>
		/// Holds only this item's own settings, keyed by CellProp. It stays null until the first
		/// set, and missing keys fall back to the parent.
		/// </summary>
		private System.Collections.Hashtable prop;

		// parent
		protected TableItem parent;

		/// <summary>
		/// Sets the properties of the current object to the properties of the object passed as a parameter
		/// </summary>
		/// <param name="reft">object containing the template properties</param>
		public void CopyProperties(TableItem reft)
		{
			// take over properties from reference
			if (reft.prop != null)
			{
				if (prop == null) prop = new System.Collections.Hashtable();
				// Only the reference's own entries are copied, not what it inherits. Existing keys
				// are overwritten and other keys are kept. Pens and brushes end up shared, not
				// cloned.
				foreach (object k in reft.prop.Keys) prop[k] = reft.prop[k];
			}
		}
		/// <summary>
		/// Sets the properties of the current object to the properties of the object passed as a parameter
		/// </summary>
		/// <param name="reft">object containing the template properties</param>
		public void CopyProperties(CellFormat reft)
		{
			// take over properties from reference
			var rftprop = reft.Keys;
			if (rftprop != null)
			{
				if (prop == null) prop = new System.Collections.Hashtable();
				// GetProperty with false takes only the format's own values.
				foreach (CellProp k in rftprop) prop[k] = reft.GetProperty(k, false);
			}
		}

		// getting and setting properties

		/// <summary>
		/// Get properties combined from <em>this</em> and any parent(s)
		/// </summary>
		/// <param name="key">key of the property to be retrieved</param>
		/// <returns>value of the specified property</returns>
		protected object getProperty(CellProp key) { return getProperty(key, true); }
		/// <summary>
		/// Get properties combined from <em>this</em> and any parent(s) (when <em>inherit</em> is set to <code>true</code>)
		/// </summary>
		/// <param name="key">key of the property to be retrieved</param>
		/// <param name="inherit">returns the value of the specified property, inherited from parent classes if applicable</param>
		/// <returns>value of the specified property</returns>
		protected object getProperty(CellProp key, bool inherit)
		{
			// inherits properties
			if (prop == null || !prop.ContainsKey(key))
			{
				// The parent is asked with inheritance on, so once this item has no entry the
				// lookup walks the whole chain. inherit=false stops only at this item. It returns
				// null when nothing up the chain holds the key.
				if (parent != null && inherit) return parent.getProperty(key);
				return null;
			}
			// A key stored with a null value counts as set and stops inheritance, so a frame set
			// to null hides the parent's frame.
			return prop[key];
		}
		/// <summary>
		/// Set the property to the specified value
		/// </summary>
		/// <param name="key">key of the property to be changed</param>
		/// <param name="value">value to set for the specified property</param>
		private void setProperty(CellProp key, object value)
		{
			// Created on the first set, so items without their own settings hold no table.
			if (prop == null) prop = new System.Collections.Hashtable(5);
			prop[key] = value;
		}

		/// <summary> Gets or sets the font name property </summary>
		/// <value>Gets or sets the <code>CellProp.FontName</code> property</value>
		public string fontname
		{
			get { return (string)getProperty(CellProp.FontName); }
			set { setProperty(CellProp.FontName, value); }
		}
		
		/// <summary>
		/// Gets or sets the font size property
		/// </summary>
		/// <value>Gets or sets the <code>CellProp.FontSize</code> property</value>
		public float fontsize
		{
			// Unboxes with no fallback, so some item up the chain must hold a float. A TableDef
			// sets one in its constructor.
			get { return (float)getProperty(CellProp.FontSize); }
			set { setProperty(CellProp.FontSize, value); }
		}
		
		/// <summary>
		/// Gets or sets the bold property
		/// </summary>
		/// <value>Gets or sets the <code>CellProp.Bold</code> property</value>
		public bool bold
		{
			// Unset anywhere in the chain reads as false.
			get { return (bool)(getProperty(CellProp.Bold) ?? false); }
			set { setProperty(CellProp.Bold, value); }
		}
		
		/// <summary>
		/// Gets or sets the italic property
		/// </summary>
		/// <value>Gets or sets the <code>CellProp.Italic</code> property</value>
		public bool italic
		{
			get { return (bool)(getProperty(CellProp.Italic) ?? false); }
			set { setProperty(CellProp.Italic, value); }
		}
		
		/// <summary>
		/// Gets or sets the underline property
		/// </summary>
		/// <value>Gets or sets the <code>CellProp.Underline</code> property</value>
		public bool underline
		{
			get { return (bool)(getProperty(CellProp.Underline) ?? false); }
			set { setProperty(CellProp.Underline, value); }
		}

		
		/// <summary>
		/// Gets or sets the text color property
		/// </summary>
		/// <value>Gets or sets the <code>CellProp.TextColor</code> property</value>
		public Color textcolor
		{
			// Unset anywhere in the chain reads as Color.Empty.
			get { return (Color)(getProperty(CellProp.TextColor) ?? Color.Empty); }
			set { setProperty(CellProp.TextColor, value); }
		}

		/// <summary>
		/// Gets or sets the align property
		/// </summary>
		/// <value>Gets or sets the <code>CellProp.Align</code> property</value>
		public ContentAlignment align
		{
			// Unset reads as 0, which matches no single ContentAlignment member.
			get { return (ContentAlignment)(getProperty(CellProp.Align) ?? 0); }
			set { setProperty(CellProp.Align, value); }
		}

		/// <summary>
		/// Gets the font style (not font name or font size)
		/// </summary>
		/// <returns>The font style as a <code>FontStyle</code></returns>
		public FontStyle fontstyle()
		{
			var fontstyle = FontStyle.Regular;
			if (bold) fontstyle |= FontStyle.Bold;
			if (italic) fontstyle |= FontStyle.Italic;
			if (underline) fontstyle |= FontStyle.Underline;
			return fontstyle;
		}

		/// <summary>
		/// Get the font
		/// </summary>
		/// <returns>The font for this table, as a <code>Font</code></returns>
		public Font font()
		{
			// return the font for this table using the derived attributes, or a default font
			if (fontname != null && fontsize != 0)
				return new Font(fontname, fontsize, fontstyle());
			// This fallback applies when no name or a zero size is found. Each call creates a new
			// Font, which the caller owns and must dispose.
			return new Font("Arial", 8.25f, fontstyle());
		}

		/// <summary>
		/// Gets or sets the fill brush
		/// </summary>
		/// <value>gets or sets the brush</value>
		public Brush brush
		{
			// Brushes and pens are stored and returned by reference, so an instance such as
			// Brushes.White is shared by every item that reads it.
			get { return (Brush)getProperty(CellProp.brush); }
			set { setProperty(CellProp.brush, value); }
		}


		/// <summary>
		/// Gets or sets the left frame pen
		/// </summary>
		/// <value>Gets or sets the pen for the left frame</value>
		public virtual Pen LeftFrame
		{
			get { return (Pen)getProperty(CellProp.leftframe); }
			set { setProperty(CellProp.leftframe, value); }
		}
		
		/// <summary>
		/// Gets or sets the top frame pen
		/// </summary>
		/// <value>Gets or sets the pen for the top frame</value>
		public virtual Pen TopFrame
		{
			get { return (Pen)getProperty(CellProp.topframe); }
			set { setProperty(CellProp.topframe, value); }
		}
		
		/// <summary>
		/// Gets or sets the right frame pen
		/// </summary>
		/// <value>Gets or sets the pen for the right frame</value>
		public virtual Pen RightFrame
		{
			get { return (Pen)getProperty(CellProp.rightframe); }
			set { setProperty(CellProp.rightframe, value); }
		}
		
		/// <summary>
		/// Gets or sets the bottom frame pen
		/// </summary>
		/// <value>Gets or sets the pen for the bottom frame</value>
		public virtual Pen BottomFrame
		{
			get { return (Pen)getProperty(CellProp.bottomframe); }
			set { setProperty(CellProp.bottomframe, value); }
		}
		
		/// <summary>
		/// Gets or sets a pen that will form the frame around the cell
		/// </summary>
		/// <value>Gets a pen for the frame, when all the four values (top, right, bottom, left) are the same. Returns null otherwise. <br/>
		/// Sets the pen for the cell, and all four values are set.</value>
		public Pen BoxFrame
		{
			get
			{
				// Pens compare by reference, so two separate pens with the same colour and width
				// do not make a box frame. Four null frames also return null.
				return (LeftFrame == TopFrame && TopFrame == RightFrame && RightFrame == BottomFrame ? LeftFrame : null);
			}
			set
			{
				// Stores the pen on this item for all four sides, overriding inherited frames.
				// Null blocks inheritance of all four.
				setProperty(CellProp.leftframe, value);
				setProperty(CellProp.topframe, value);
				setProperty(CellProp.rightframe, value);
				setProperty(CellProp.bottomframe, value);
			}
		}


		/// <summary> Gets or sets the left padding </summary>
		/// <value>Returns the left padding as an <code>int</code></value>
		public virtual int LeftPadding
		{
			// As with font size, an int must be found up the chain. TableDef sets all four
			// paddings to 0.
			get { return (int)getProperty(CellProp.leftpadding); }
			set { setProperty(CellProp.leftpadding, value); }
		}

		/// <summary> Gets or sets the top padding </summary>
		/// <value>Returns the top padding as an <code>int</code></value>
		public virtual int TopPadding
		{
			get { return (int)getProperty(CellProp.toppadding); }
			set { setProperty(CellProp.toppadding, value); }
		}

		/// <summary> Gets or sets the right padding </summary>
		/// <value>Returns the right padding as an <code>int</code></value>
		public virtual int RightPadding
		{
			get { return (int)getProperty(CellProp.rightpadding); }
			set { setProperty(CellProp.rightpadding, value); }
		}

		/// <summary> Gets or sets the bottom padding </summary>
		/// <value>Returns the bottom padding as an <code>int</code></value>
		public virtual int BottomPadding
		{
			get { return (int)getProperty(CellProp.bottompadding); }
			set { setProperty(CellProp.bottompadding, value); }
		}

		// additional functions
		/// <summary>
		/// Gets or sets a general cell padding value
		/// </summary>
		/// <value>Sets the cell padding to a specified value. Returns the cell padding only when all four (left, top, right, bottom) paddings are the same. Returns <code>null</code> otherwise.</value>
		public object CellPadding
		{
			get
			{
				// get general cell padding value, when the value is the same for all four sides
				if (LeftPadding == TopPadding && TopPadding == RightPadding && RightPadding == BottomPadding)
					return LeftPadding;
				else
					return null;
			}
			// The value is stored as given, and the padding getters unbox it as int, so anything
			// else, null included, makes them throw.
			set
			{
				// set general cell padding
				setProperty(CellProp.leftpadding, value);
				setProperty(CellProp.toppadding, value);
				setProperty(CellProp.rightpadding, value);
				setProperty(CellProp.bottompadding, value);
			}
		}


		// HTML style string
		/// <summary>
		/// Generate a string containing HTML formatted text, defining styling.
		/// </summary>
		/// <param name="withborder">Set to true to include frame definitions</param>
		/// <returns>New HTML style formatted <code>string</code></returns>
		public string HtmlStyle(bool withborder)
		{
			StringBuilder sb = new StringBuilder();
			// Only this item's own entries are written, not inherited ones.
			if (prop != null)
			{
				// style properties
				if (prop.ContainsKey(CellProp.FontName)) sb.AppendFormat("font-family:{0}; ", prop[CellProp.FontName]);
				if (prop.ContainsKey(CellProp.FontSize)) sb.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "font-size:{0}pt; ", (float)prop[CellProp.FontSize]);
				if (prop.ContainsKey(CellProp.Bold)) sb.AppendFormat("font-weight:{0}; ", ((bool)prop[CellProp.Bold]) ? "bold" : "400");
				if (prop.ContainsKey(CellProp.Italic)) sb.AppendFormat("font-style:{0}; ", ((bool)prop[CellProp.Italic]) ? "italic" : "normal");
				if (prop.ContainsKey(CellProp.Underline)) sb.AppendFormat("text-decoration:{0}; ", ((bool)prop[CellProp.Underline]) ? "underline" : "none");
				if (prop.ContainsKey(CellProp.Align))
				{
					string h, v;
					// ContentAlignment members are single flags, so combinations and 0 fall to
					// top-left.
					switch ((ContentAlignment)prop[CellProp.Align])
					{
						case ContentAlignment.TopLeft: h = "left"; v = "top"; break;
						case ContentAlignment.TopCenter: h = "center"; v = "top"; break;
						case ContentAlignment.TopRight: h = "right"; v = "top"; break;
						case ContentAlignment.MiddleLeft: h = "left"; v = "middle"; break;
						case ContentAlignment.MiddleCenter: h = "center"; v = "middle"; break;
						case ContentAlignment.MiddleRight: h = "right"; v = "middle"; break;
						case ContentAlignment.BottomLeft: h = "left"; v = "bottom"; break;
						case ContentAlignment.BottomCenter: h = "center"; v = "bottom"; break;
						case ContentAlignment.BottomRight: h = "right"; v = "bottom"; break;
						default: h = "left"; v = "top"; break;
					}
					sb.AppendFormat("vertical-align:{0}; text-align:{1}; ", v, h);
				}
				// Alpha is dropped: Color.FromArgb(0, 25, 64) gives #001940.
				if (prop.ContainsKey(CellProp.TextColor)) sb.AppendFormat("color:{0}; ", HtmlColor((Color)prop[CellProp.TextColor]));
				if (prop.ContainsKey(CellProp.brush))
				{
					Brush b = (Brush)prop[CellProp.brush];
					if (b is SolidBrush) sb.AppendFormat("background-color:{0}; ", HtmlColor(((SolidBrush)b).Color));
				}
			}
			// Frames use the inherited getters, unlike the style part above, so a parent's frame
			// appears again in a child's style when withborder is true.
			if (withborder)
			{
				if (BoxFrame != null)
				{
					sb.Append(borderstyle(LeftFrame, ""));
				}
				else
				{
					sb.Append(borderstyle(LeftFrame, "-left"));
					sb.Append(borderstyle(TopFrame, "-top"));
					sb.Append(borderstyle(RightFrame, "-right"));
					sb.Append(borderstyle(BottomFrame, "-bottom"));
				}
			}
			if (sb.Length > 0)
				return String.Format(" style=\"{0}\"", sb.ToString().Trim());
			else
				return String.Empty;
		}
		/// <summary>
		/// Specifies the border style
		/// </summary>
		/// <param name="p">the pen to use</param>
		/// <param name="stylename">suffix of the CSS border property (e.g. "-left"), empty for all sides</param>
		/// <returns>the CSS border declaration, or an empty string</returns>
		private static String borderstyle(Pen p, String stylename)
		{
			// Specifies the border style
			if (p == null) return String.Empty;
			// Only solid-colour pens map to CSS. Hatch, texture and gradient pens yield nothing.
			if (p.PenType == System.Drawing.Drawing2D.PenType.SolidColor)
			{
				Color c = p.Color;
				// An empty colour or zero width writes an explicit none rather than leaving the
				// side out.
				if (c.IsEmpty || p.Width == 0) return String.Format("border{0}:none; ", stylename);
				String style;
				// DashDot counts as dashed and DashDotDot as dotted. Solid and Custom count as
				// solid.
				switch (p.DashStyle)
				{
					case System.Drawing.Drawing2D.DashStyle.Dash:
					case System.Drawing.Drawing2D.DashStyle.DashDot:
						style = "dashed"; break;
					case System.Drawing.Drawing2D.DashStyle.Dot:
					case System.Drawing.Drawing2D.DashStyle.DashDotDot:
						style = "dotted"; break;
					default:
						style = "solid"; break;
				}
				// The pen width is taken as a pixel count.
				return String.Format(System.Globalization.CultureInfo.InvariantCulture, "border{0}:{1} {2}px {3}; ", stylename, HtmlColor(p.Color), p.Width, style);
			}
			return String.Empty;
		}
		/// <summary>
		/// Formats the color specification used in HTML
		/// </summary>
		/// <param name="c">the originating Color</param>
		/// <returns>a string formatted with the hex value of the Color</returns>
		private static String HtmlColor(Color c)
		{
			// Formats the color specification used in HTML
			return String.Format("#{0:X6}", c.ToArgb() & 0x00ffffff);
		}

		// Prepare Excel (xls) File - borders
		/// <summary>
		/// translates a .NET Pen into an Excel line style
		/// </summary>
		/// <param name="pen">the pen to be translated</param>
		/// <returns>The Excel line style, as an <code>Excel.XlLineStyle</code></returns>
		public object ExcelLineStyle(Pen pen)
		{
			// translates a .NET Pen into an Excel line style
			if (pen == null) return Excel.XlLineStyle.xlLineStyleNone;
			// A null pen maps to none. Solid and Custom fall through to continuous.
			switch (pen.DashStyle)
			{
				case System.Drawing.Drawing2D.DashStyle.Dash: return Excel.XlLineStyle.xlDash;
				case System.Drawing.Drawing2D.DashStyle.DashDot: return Excel.XlLineStyle.xlDashDot;
				case System.Drawing.Drawing2D.DashStyle.DashDotDot: return Excel.XlLineStyle.xlDashDotDot;
				case System.Drawing.Drawing2D.DashStyle.Dot: return Excel.XlLineStyle.xlDot;
			}
			return Excel.XlLineStyle.xlContinuous;
		}
		/// <summary>
		/// translates a .NET Pen into an Excel line width
		/// </summary>
		/// <param name="pen">the .NET pen to be translated</param>
		/// <returns>a <code>Excel.XlBorderWeight</code> value</returns>
		public object ExcelLineWidth(Pen pen)
		{
			// translates a .NET Pen into an Excel line width
			if (pen == null) return null;
			// Up to 0.5 is hairline, up to 1 thin, up to 2 medium, and anything above is thick, so
			// a 1.5 pen becomes medium.
			if (pen.Width <= 0.5)
				return Excel.XlBorderWeight.xlHairline;
			else if (pen.Width <= 1)
				return Excel.XlBorderWeight.xlThin;
			else if (pen.Width <= 2)
				return Excel.XlBorderWeight.xlMedium;
			else
				return Excel.XlBorderWeight.xlThick;
		}
		/// <summary>
		/// Get the Excel color of a .NET pen
		/// </summary>
		/// <param name="pen">the .NET pen to translate the color from</param>
		/// <returns>a value representing a color below 16777216 (e.g. 0x1000000)</returns>
		public int ColorFromPen(Pen pen) { return ToExcelColor(pen.Color); }
		/// <summary>
		/// Translates a .NET Color into an Excel color number
		/// </summary>
		/// <param name="c">the .NET color to be translated</param>
		/// <returns>a value representing a color below 16777216 (e.g. 0x1000000)</returns>
		public int ToExcelColor(Color c) { return (c.B << 16) + (c.G << 8) + c.R; }
		/// <summary>
		/// Translates a .NET pen into an Excel border
		/// </summary>
		/// <param name="b">the border to be used</param>
		/// <param name="pen">the .NET pen used to generate the values</param>
		public void BorderFromPen(Excel.Border b, Pen pen)
		{
			// translates a .NET pen into an Excel border
			if (pen != null)
			{
				// A null pen leaves the Excel border untouched rather than clearing it.
				b.LineStyle = ExcelLineStyle(pen);
				b.Weight = ExcelLineWidth(pen);
				// Excel takes blue in the high byte: R=0, G=25, B=64 becomes 64·65536 + 25·256 =
				// 4200704. Alpha is dropped.
				b.Color = ColorFromPen(pen);
			}
		}

		/// <summary>
		/// Applies the frames set on this <code>TableItem</code> as borders of the <code>Range</code>
		/// </summary>
		/// <param name="range">the target <code>Range</code></param>
		public virtual void ExportExcelBorder(Excel.Range range)
		{
			// Only this item's own frames are written. A frame explicitly set to null leaves that
			// Excel edge unchanged.
			if (prop != null)
			{
				if (prop.ContainsKey(CellProp.leftframe)) BorderFromPen(range.Borders[Excel.XlBordersIndex.xlEdgeLeft], (Pen)prop[CellProp.leftframe]);
				if (prop.ContainsKey(CellProp.rightframe)) BorderFromPen(range.Borders[Excel.XlBordersIndex.xlEdgeRight], (Pen)prop[CellProp.rightframe]);
				if (prop.ContainsKey(CellProp.topframe)) BorderFromPen(range.Borders[Excel.XlBordersIndex.xlEdgeTop], (Pen)prop[CellProp.topframe]);
				if (prop.ContainsKey(CellProp.bottomframe)) BorderFromPen(range.Borders[Excel.XlBordersIndex.xlEdgeBottom], (Pen)prop[CellProp.bottomframe]);
			}
		}

		// Prepare Excel (xls) File - font, alignment and background of the cell
		/// <summary>
		/// Applies the properties set on this <code>TableItem</code> to the <code>Range</code>
		/// </summary>
		/// <param name="range">the target <code>Range</code></param>
		public virtual void ExportExcel(Excel.Range range)
		{
			// Only this item's own entries are applied, as in HtmlStyle. Inherited values reach
			// the sheet through the parent's wider range.
			if (prop != null)
			{
				// apply font properties, alignment and background
				if (prop.ContainsKey(CellProp.FontName)) range.Font.Name = prop[CellProp.FontName];
				if (prop.ContainsKey(CellProp.FontSize)) range.Font.Size = prop[CellProp.FontSize];
				if (prop.ContainsKey(CellProp.TextColor)) range.Font.Color = ToExcelColor((Color)prop[CellProp.TextColor]);
				if (prop.ContainsKey(CellProp.Bold)) range.Font.Bold = prop[CellProp.Bold];
				if (prop.ContainsKey(CellProp.Italic)) range.Font.Italic = prop[CellProp.Italic];
				if (prop.ContainsKey(CellProp.Underline)) range.Font.Underline = prop[CellProp.Underline];

				if (prop.ContainsKey(CellProp.Align))
				{
					// Alignments outside the nine named values leave both null, and null is
					// assigned to the range.
					object horAlign = null, verAlign = null;
					switch ((ContentAlignment)prop[CellProp.Align])
					{
						case ContentAlignment.TopLeft:
							horAlign = Excel.XlHAlign.xlHAlignLeft;
							verAlign = Excel.XlVAlign.xlVAlignTop;
							break;
						case ContentAlignment.TopCenter:
							horAlign = Excel.XlHAlign.xlHAlignCenter;
							verAlign = Excel.XlVAlign.xlVAlignTop;
							break;
						case ContentAlignment.TopRight:
							horAlign = Excel.XlHAlign.xlHAlignRight;
							verAlign = Excel.XlVAlign.xlVAlignTop;
							break;
						case ContentAlignment.MiddleLeft:
							horAlign = Excel.XlHAlign.xlHAlignLeft;
							verAlign = Excel.XlVAlign.xlVAlignCenter;
							break;
						case ContentAlignment.MiddleCenter:
							horAlign = Excel.XlHAlign.xlHAlignCenter;
							verAlign = Excel.XlVAlign.xlVAlignCenter;
							break;
						case ContentAlignment.MiddleRight:
							horAlign = Excel.XlHAlign.xlHAlignRight;
							verAlign = Excel.XlVAlign.xlVAlignCenter;
							break;
						case ContentAlignment.BottomLeft:
							horAlign = Excel.XlHAlign.xlHAlignLeft;
							verAlign = Excel.XlVAlign.xlVAlignBottom;
							break;
						case ContentAlignment.BottomCenter:
							horAlign = Excel.XlHAlign.xlHAlignCenter;
							verAlign = Excel.XlVAlign.xlVAlignBottom;
							break;
						case ContentAlignment.BottomRight:
							horAlign = Excel.XlHAlign.xlHAlignRight;
							verAlign = Excel.XlVAlign.xlVAlignBottom;
							break;
					}
					range.HorizontalAlignment = horAlign;
					range.VerticalAlignment = verAlign;
				}
				// Only solid brushes give an interior colour. Other brushes leave it unchanged.
				if (prop.ContainsKey(CellProp.brush))
				{
					Brush b = (Brush)prop[CellProp.brush];
					if (b is SolidBrush)
					{
						range.Interior.Color = ToExcelColor(((SolidBrush)b).Color);
					}
				}
			}
		}
	}

	/// <summary>
	/// Stores the width settings of a single table column.
	/// </summary>
	public class TableColumnWidth
	{
		/// <summary> The <em>Minimum width</em> of the column </summary>
		public int minwidth;
		/// <summary> The <em>Maximum width</em> of the columm </summary>
		public int maxwidth;
		/// <summary> The <em>Fixed width</em> of the column </summary>
		public int fixedwidth;
		/// <summary> The <em>Real width</em> of the column, once displayed </summary>
		public int realwidth;
		/// <summary>
		/// Constructor for the <code>TableColumnWidth</code> class
		/// </summary>
		public TableColumnWidth()
		{
			// 0 means no fixed width, and startrender then starts from minwidth.
			fixedwidth= 0;
			// maxwidth is not evaluated
		}
	}
	/// <summary>
	/// Stores all the column widths for a table. Grows automatically when a column beyond the current count is accessed.
	/// </summary>
	/// <remarks>
	/// Although the <code>List</code> used is an implemented type and is essentially inefficient for an array-like structure, due
	/// to the current no-deletion status of the object it is deemed OK to use an implementation dependent structure.
	///	Also this adds automatic growth functionality.
	/// </remarks>
	public class ColumnWidths
	{
		/// <summary> A <code>List</code> of <code>TableColumnWidth</code> objects </summary>
		private List<TableColumnWidth> widths;
		/// <summary>
		/// Constructor for the <code>ColumnWidths</code> class
		/// Default initializes an 8-item <code>TableColumnWidth</code> list that can automatically grow
		/// </summary>
		public ColumnWidths()
		{
			// initialize a 8-item list
			widths= new List<TableColumnWidth>(8);
		}
		/// <summary>
		/// Prepares for a new rendering run by resetting the real widths to the fixed or minimum widths.
		/// </summary>
		public void startrender()
		{
			// A fixed width above zero wins over the minimum. maxwidth is never used here.
			foreach (TableColumnWidth obj in this.widths)
			{
				// set real width to fixed width or minimum width for initial setting (resolved in CheckColumnSpan)
				if (obj.fixedwidth>0) obj.realwidth= obj.fixedwidth; else obj.realwidth= obj.minwidth;
			}
		}
		
		/// <summary>
		/// Gets or sets the value of the width of a cell at a particular location from the left of the line.
		/// </summary>
		/// <param name="index">The specific location (0-to basefield length) of the column width required</param>
		/// <returns>A <code>TableColumnWidth</code> structure cataloging the width of the column</returns>
		public TableColumnWidth this[int index]
		{
			// Reading an index past the end appends default columns, so even a lookup raises count
			// and ColumnCount. Example: with count 3, reading [5] makes count 6.
			get { while (index >= this.widths.Count) this.widths.Add(new TableColumnWidth()); return this.widths[index]; }
			set { while (index >= this.widths.Count) this.widths.Add(new TableColumnWidth()); this.widths[index]= value; }
		}

		/// <summary>
		/// Gets the value of the totals of all the cells added together
		/// </summary>
		/// <returns>An <code> Integer </code> of the total of all the cells added together</returns>
		public int TotalRealWidth()
		{
			int width = 0;
			foreach (TableColumnWidth columnwidth in this.widths) width+= columnwidth.realwidth;
			return width;
		}
		/// <summary>
		/// Calculates the total width of a table beginning at a particular start point, and spanning across the row for a given number of cells
		/// </summary>
		/// <param name="startcol">The initial starting table cell reference point (x co-ordinate)</param>
		/// <param name="span">The number of cells across the table that is to be included in this calculation (including the starting point)</param>
		/// <returns>An <code> Integer </code> of the total width.</returns>
		public int RealWidth(int startcol, int span)
		{
			// With real widths 50, 60 and 70, RealWidth(1, 5) clips the span to 2 and returns 130,
			// and RealWidth(3, 1) returns 0. A start past the end does not grow the list, unlike
			// the indexer.
			if (startcol >= widths.Count) return 0;
			// A span of 0 counts as one column, so 0 and 1 give the same width.
			if (span == 0) span= 1;
			if (startcol + span > widths.Count) span= widths.Count - startcol;
			int width = 0;
			for (; span>0; span--)
			{
				width+= widths[startcol].realwidth;
				startcol++;
			}
			return width;
		}

		/// <summary>
		/// Returns the count of items stored in the column widths
		/// </summary>
		/// <value>An <code> Integer </code> of the number of columns in the table</value>
		public int count
		{
			get { return widths.Count; }
		}
		/// <summary>
		/// Removes all of the columns from the internal structure
		/// </summary>
		public void Clear()
		{
			widths.Clear();
		}
	}
	/// <summary>
	/// Describes a table object. A TableDef is a TableItem, meaning the methods in <code>TableItem</code> are callable, and present.
	/// </summary>
	public class TableDef : TableItem
	{
		/// <summary>
		/// Rows added to this list directly, without AddRow, get no parent and inherit nothing from
		/// the table.
		/// </summary>
		public List<TableRow> rows;					// TableRows
		private ColumnWidths columnwidths;				// column width

		private Size m_size;

		/// <summary>
		/// Constructor for the <code>TableDef</code> class 
		/// </summary>
		public TableDef()
		{
			rows = new List<TableRow>();
			// Default Settings
			brush = Brushes.White;
			fontname = "Arial";
			fontsize = 8.25f;
			// These defaults let the unboxing getters, font size and padding, resolve for every
			// row and cell below the table.
			textcolor = Color.FromArgb(0, 25, 64); ;
			align = ContentAlignment.MiddleLeft;

			columnwidths = new ColumnWidths();

			// Table, line settings
			bold = false; italic = false; underline = false;
			// This later assignment wins, so the table default is top-left, not middle-left.
			align = ContentAlignment.TopLeft;
			// frame and padding are in TableItem
			LeftPadding = 0; RightPadding = 0; TopPadding= 0; BottomPadding = 0;
		}

		/// <summary>
		/// Add a <code>TableRow</code> to a TableDef.
		/// </summary>
		/// <param name="row">The row to be added</param>
		/// <returns>The row that has been added to the <code>TableDef</code></returns>
		public TableRow AddRow(TableRow row)
		{
			// add row
			row.SetParent(this);
			// The parent is set before the row joins the list, so the row inherits the table's
			// properties from the start.
			rows.Add(row);
			return row;
		}

		/// <summary>
		/// Deletes a <code>TableRow</code> containing a specific <code> TableDef</code> index
		/// </summary>
		/// <param name="index">The specific index (line number of row) to delete</param>
		public void DeleteRow(int index)
		{
			// Column widths are kept, so ColumnCount does not shrink after a row is deleted.
			rows.RemoveAt(index);
		}
		
		/// <summary>
		/// Add a <code>TableRow</code> with empty attributes to the <code>TableDef</code>
		/// </summary>
		/// <returns>A reference to the <code>TableRow</code> just added</returns>
		public TableRow AddRow() { return AddRow(new TableRow()); }

		/// <summary>
		/// Perform a boolean test on a <code>TableRow</code> to see if it is the first row in a TableDef (top row)
		/// </summary>
		/// <param name="row">The row to test</param>
		/// <returns><code>true</code> if the row is the first row in the <code>TableDef</code> (from the top), <code>false</code> otherwise</returns>
		public bool IsFirstRow(TableRow row)
		{ return (rows.Count > 0 ? rows[0] == row : false); }
		
		/// <summary>
		/// Perform a boolean test on a <code>TableRow</code> to see if it is the last row in a TableDef (bottom row).
		/// </summary>
		/// <param name="row">The row to test</param>
		/// <returns><code>true</code> if the row is the last (bottom) row in the <code>TableDef</code>, otherwise <code>false</code>.</returns>
		public bool IsLastRow(TableRow row)
		{ return (rows.Count > 0 ? rows[rows.Count-1] == row : false); }

		/// <summary>
		/// Draws the current TableDef table onto the specified <code>Graphics</code> canvas at the specified <code>Point</code> position.
		/// </summary>
		/// <param name="g">The <code>Graphics</code> object on which to draw the table</param>
		/// <param name="pos">The <code>Point</code> position on the <code>Graphics</code> canvas at which the table will be drawn (measured from left to right)</param>
		public void Draw(Graphics g, Point pos)
		{
			// pos is a copy, so the caller's point is unchanged. Rows stack by the heights from
			// the last Render.
			for (int i = 0; i < rows.Count; i++)
			{
				rows[i].Draw(g, pos);
				pos.Y += rows[i].height;
			}
		}
		/// <summary>
		/// Draws the current TableDef table onto the specified <code>Graphics</code> canvas at the specified <code>Point</code> position,
		/// starting and ending at a point in <code>TableRow</code> space as described by the <code>firstrow</code> and <code>lastrow</code> values provided to the method.
		/// </summary>
		/// <param name="g">The <code>Graphics</code> object on which to draw the table</param>
		/// <param name="pos">The <code>Point</code> position on the <code>Graphics</code> canvas at which the table will be drawn (measured from left to right)</param>
		/// <param name="firstrow">The <code>TableRow</code> index from <code>TableDef</code> space at which to being drawing</param>
		/// <param name="lastrow">The <code>TableRow</code> index from <code>TableDef</code> space at which to stop drawing</param>
		/// Can be used from PrintPageEvent
		public void Draw(Graphics g, Point pos, int firstrow, int lastrow)
		{
			// as good as possible...
			if (firstrow >= rows.Count) firstrow = 0;
			// A firstrow past the end restarts at 0, and firstrow must not be negative. On an
			// empty table lastrow becomes -1 and nothing is drawn.
			if (lastrow >= rows.Count) lastrow= rows.Count-1;
			for (int i= firstrow; i<=lastrow; i++)
			{
				rows[i].Draw(g, pos);
				pos.Y += rows[i].height;
			}
		}

		/// <summary>
		/// Renders a <code>Size</code> object based on the <code>Graphics</code> object provided
		/// </summary>
		/// <param name="g">The <code>Graphics</code> object from which to render the <code>Size</code></param>
		/// <returns>A <code>Size</code> where the height and width are generated for the current table, imposed on the <code>Graphics</code> provided</returns>
		public Size Render(Graphics g)
		{
			// The size is reset even for an empty table, which then reports 0 x 0 and leaves the
			// column widths untouched.
			m_size = new Size(0, 0);
			// at least one row in TableDef
			if (rows.Count > 0)
			{
				// Resets real widths to their fixed or minimum values so repeated Render calls
				// start from the same base rather than from the previous run's widths.
				columnwidths.startrender();
				// TableDef size
				m_size.Height = 0;
				// first determine all cell contents, size of rows with all (not spanned) cells
				// second - summing table width - now with spanned cells
				for (int i = 0; i < rows.Count; i++) rows[i].Render(g, ref columnwidths);
				// third setting width for each cell and row
				for (int i = 0; i < rows.Count; i++) rows[i].SetWidth(ref columnwidths, false);
				// fourth check column span cells
				for (int i = 0; i < rows.Count; i++) rows[i].CheckColumnSpan(g, ref columnwidths);
				// fifth setting width for each cell and row after spanned column(s)
				for(int i = 0; i < rows.Count; i++)	rows[i].SetWidth(ref columnwidths, true);
				// Heights are summed after the last width pass, so they come from the rows' final
				// state.
				for (int i = 0; i < rows.Count; i++) m_size.Height += rows[i].height;
				// Width comes from the column list, not from any row's cells.
				m_size.Width = columnwidths.TotalRealWidth();
				// return height and width of table
			}
			return m_size;
		}

		/// <summary>
		/// Gets the size of the table at the current state of construction
		/// </summary>
		/// <value>The size of the table</value>
		/// Returns the table size only correctly after calling Render(g)
		public Size size
		{ get { return m_size; } }

		/// <summary>
		/// Converts a <code>TableDef</code> coordinate system from an x,y system to a <code>TableCell</code> system.
		/// </summary>
		/// <param name="x">x co-ordinate value at current table position</param>
		/// <param name="y">y co-ordinate value at current table position</param>
		/// <returns>A <code>TableCell</code> based on the x,y co-ordinate system provided.</returns>
		public TableCell Cell(int x, int y)
		{
			return rows[y].cells[x];
		}

		/// <summary>
		/// Gets the dimensions of the <code>TableDef</code> table when transposed to a <code>TableCell</code> system.
		/// </summary>
		/// <returns>A <code>Size</code> describing the size of the table in x,y coordinates.</returns>
		public Size CellSize()
		{
			// The column count comes from the column-width list, so it is meaningful only after
			// Render and can include columns added by indexer reads.
			return new Size(ColumnCount(), RowCount());
		}
		/// <summary>
		/// Gets the number of rows in the table.
		/// </summary>
		/// <returns>The height of the table (measured by number of rows)</returns>
		public int RowCount()
		{
			return rows.Count;
		}
		/// <summary>
		/// Gets the number of columns in the table.
		/// </summary>
		/// <returns>The width of the table (measured by the number of columns)</returns>
		public int ColumnCount()
		{
			return columnwidths.count;
		}

		/// <summary>
		/// Returns a reference to all the <code>Columns</code> in the <code>TableDef</code>
		/// </summary>
		/// <value>A <code>ColumnWidths</code> object.</value>
		public ColumnWidths Columns
		{
			get { return columnwidths; }
		}
		
		/// <summary>
		/// Given a width of a column and a number of columns to examine, calculate the union of the total width of all columns
		/// </summary>
		/// <param name="column">the skip number from the first column in the table (the left) to start the calculation at</param>
		/// <param name="nCount">The number of columns to span to (0 being just the initial column)</param>
		/// <returns>A <code>integer</code> of the union of all column widths from the selected <code>TableCell</code></returns>
		public int RealColumnSpanWidth(int column, int nCount)
		{
			return columnwidths.RealWidth(column, nCount);
		}
		
		/// <summary>
		/// Returns a string of this table formatted as it would be in a HTML document.
		/// </summary>
		/// <returns>An HTML <code>string</code> representation of the table</returns>
		public string HtmlString()
		{
			StringBuilder sb= new StringBuilder();
			
			sb.AppendFormat("<table cellspacing=\"0\" {0}>\r\n", HtmlStyle(true));
			for (int i = 0; i < rows.Count; i++) sb.Append(rows[i].HtmlString(columnwidths));
			sb.Append("</table>\r\n");
			return sb.ToString();
		}

		/// <summary>
		/// Builds a complete valid HTML string for this table
		/// </summary>
		/// <param name="ho">The <code>HtmlOutput</code> object to build into</param>
		public void CreateHTML(HtmlOutput ho)
		{
			ho.htmltext.AppendFormat("<table cellspacing='0' {0}>\n", HtmlStyle(true));
			for (int i=0; i<rows.Count; i++) rows[i].CreateHTML(ho, columnwidths);
			ho.htmltext.Append("</table>\n");
		}

		/// <summary>
		/// Returns a string of this table
		/// </summary>
		/// <param name="separator">The character that will seperate the cell data</param>
		/// <returns>A simple <code>string</code> of characters</returns>
		public string TextString(char separator)
		{
			StringBuilder sb= new StringBuilder();
			// Every row, the last one included, ends with CRLF.
			for (int i = 0; i < rows.Count; i++) sb.Append(rows[i].TextString(separator) + "\r\n");
			return sb.ToString();
		}

		/// <summary>
		/// Writes the table's data and formatting into the given Excel range.
		/// </summary>
		/// <param name="range">The target Excel <code>Range</code></param>
		public override void ExportExcel(Excel.Range range)
		{
			// Table formatting goes on the whole range first, then each row overrides on its own
			// range, and the table frame goes last so its outer edges win over the row borders.
			base.ExportExcel(range);
			for (int r = 0; r < rows.Count; r++)
			{
				// apply currency format to the row
				if (CurrencyFormat != null)
					rows[r].CurrencyFormat = CurrencyFormat;
				// Row r spans columns 0 to ColumnCount() - 1, so Render must have run for the
				// count to be right. A null table CurrencyFormat leaves each row's own format in
				// place.
				rows[r].ExportExcel(range.get_Range(excelexport.RCtoA1(r, 0), excelexport.RCtoA1(r, ColumnCount() - 1)));
			}
			ExportExcelBorder(range);
		}

		/// <summary>
		/// Gets or sets the currency format passed to the rows on Excel export
		/// </summary>
		public teldarel.common.currency CurrencyFormat { get; set; }

		/// <summary>
		/// Draws a pen around all cell borders in the current table object (both internal, and outer).
		/// </summary>
		/// <param name="pen">A <code>Pen</code> object to be used to draw on the <code>TableCell</code> borders</param>
		public void setInnerFrame(Pen pen)
		{
			// sets the frames of rows without frame values (top, bottom) and 
			// cells of other cell without frame values (left, right)
			setInnerHorizontalIfNotSet(pen);
			setInnerVerticalIfNotSet(pen);
		}
		
		/// <summary>
		/// Draw a horizontal line through the middle of the current table using a specified <code>Pen</code>
		/// </summary>
		/// <param name="pen">The <code>Pen</code> object to use to draw the line</param>
		public void setInnerHorizontal(Pen pen)
		{
			// Unlike the IfNotSet variant this overwrites existing row frames. The last row is
			// skipped so the outer bottom edge stays as it is.
			if (rows.Count > 1) for (int i = 0; i <= rows.Count - 2; i++) rows[i].BottomFrame = pen;
		}
		
		/// <summary>
		/// Draws a vertical line through the middle of the current table using a specified <code>Pen</code>
		/// </summary>
		/// <param name="pen">The <code>Pen</code> object to use to draw the line</param>
		public void setInnerVertical(Pen pen)
		{
			if (rows.Count > 0)
				for (int i = 0; i < rows.Count; i++) rows[i].setInnerVertical(pen);
		}
		
		/// <summary>
		/// Sets the bottom frame of all rows but the last to the pen, where neither the row nor its cells already have a bottom frame; otherwise only cells without a bottom frame get the pen.
		/// </summary>
		/// <param name="pen">The <code>Pen</code> to use to draw the horizontal line in the cell</param>
		protected void setInnerHorizontalIfNotSet(Pen pen)
		{
			// BottomFrame reads through the parent chain, so a bottom frame inherited from the
			// table counts as set and the row is left alone. The last row is skipped so the outer
			// bottom edge is not touched.
			if (rows.Count > 1)
				for (int i = 0; i <= rows.Count - 2; i++)
					if (rows[i].BottomFrame == null) 
						if (rows[i].cells.All((cell) => cell.BottomFrame == null))	// if all cells are null -> row.BottomFrame = pen; else set every cell null frames to pen
							rows[i].BottomFrame = pen;
						else
						{
							// Some cells already have a bottom frame, so only the gaps are filled
							// and those cells keep their own frames.
							foreach (TableCell cell in rows[i].cells) 
								if (cell.BottomFrame == null)
									cell.BottomFrame = pen;
						}
		}
		/// <summary>
		/// Sets the inner vertical frames of each row to the pen where they are not set yet.
		/// </summary>
		/// <param name="pen">The <code>Pen</code> to use to draw the vertical line in the cell</param>
		protected void setInnerVerticalIfNotSet(Pen pen)
		{
			if (rows.Count > 0)
				for (int i = 0; i < rows.Count; i++) rows[i].setInnerVerticalIfNotSet(pen);
		}
		
		/// <summary>
		/// Marks all rows of the table to be kept together.
		/// </summary>
		public void KeepAllTogether()
		{
			if (RowCount() > 0)
				for (int i = 0; i < RowCount(); i++) rows[i].keeptogether = true;
		}
		/// <summary>
		/// Fills up missing width (for example happens in a three column table when table width is not divisible by 3) for exactly fitting width
		/// </summary>
		/// <param name="g">The <code>Graphics</code> object to use to do the calculation</param>
		/// <param name="width">The width the table should fill</param>
		public void usefullwidth(Graphics g, int width)
		{
			// Fills up missing width (for example happens in a 3 column table when width is not dividable by 3) for exact fitting width
			if (this.size.Width < width - 1)
			{
				// Relies on size from an earlier Render. It only widens: a table already at least
				// width - 1 wide is left as it is.
				int colsum= 0;
				for (int i= 0; i<columnwidths.count; i++)
					colsum+= columnwidths[i].fixedwidth;
				// Scales only the columns without a fixed width so they fill what is left after
				// fixed widths, aiming at width - 1. Example: three free columns of 40 (size.Width
				// 120) and width 200 give f = 199 / 120 ≈ 1.658, so each becomes floor(66.3) = 66.
				float f= ((float)(width-1-colsum))/(float)(this.size.Width-colsum);
				int newsum= 0;
				for (int i= 0; i<columnwidths.count; i++)
				{
					// Free columns are turned into fixed ones here, so the scaled widths survive
					// the next Render and later calls treat them as fixed.
					if (columnwidths[i].fixedwidth == 0)
						columnwidths[i].fixedwidth= (int)Math.Floor(columnwidths[i].realwidth * f);
					newsum+= columnwidths[i].fixedwidth;
				}
				// The rounding remainder goes to the first column so the sum meets width exactly.
				// In the example 200 - 198 adds 2, giving 68, 66, 66.
				columnwidths[0].fixedwidth += (width-newsum);	// missing on the left
				// Render again so rows, cells and size pick up the new fixed widths.
				this.Render(g);
			}
		}

		//--- methods for hit testing functions

		/// <summary>
		/// From a given <code>Point</code> position returns the <code>TableCellPos</code> class containing information about the table cell determined by the coordinates
		/// </summary>
		/// <param name="pt">the <code>Point</code> to use to determine which cell it is at</param>
		/// <returns>The <code>TableCellPos</code> object specified from the point</returns>
		public TableCellPos CellFromPoint(Point pt)
		{
			// Returns null when the point lies below the last row.
			int rnr = RowFromPoint(pt.Y);
			if (rnr >= 0)
				return rows[rnr].CellFromPoint(pt.X, rnr);
			return null;
		}

		/// <summary>
		/// Returns an <code>int</code> representing the <code>TableRow</code> containing a specific point from the global <code>TableDef</code> width.
		/// </summary>
		/// <param name="pos">integer representing the point to return the <code>TableCell</code> from</param>
		/// <returns>An <code>int</code> representing the row containing the provided <code>Point</code></returns>
		public int RowFromPoint(int pos)
		{
			int height = 0;

			for (int i = 0; i < rows.Count; i++)
			{
				height += rows[i].height;
				// A y on a row boundary belongs to the upper row, and y ≤ 0 gives row 0. With
				// heights 20 and 30: 20 gives 0, 21 gives 1, 50 gives 1, 51 gives -1.
				if (height >= pos) return i;
			}

			return -1;
		}

		/// <summary>
		/// Returns a <code>Rectangle</code> space for the referenced <code>TableCell</code> at the supplied <code>Point</code>.
		/// </summary>
		/// <param name="cell">The <code>TableCell</code> object to obtain the rectangle from</param>
		/// <returns>A generated <code>Rectangle</code> space based on the co-ordinates of the table</returns>
		public Rectangle CellRect(Point cell)
		{
			return CellRect(cell.X, cell.Y);
		}
		
		/// <summary>
		/// Returns a <code>Rectangle</code> space for the referenced <code>TableCell</code> at the supplied x and y offsets.
		/// </summary>
		/// <param name="x">The x co-ordinate value to examine</param>
		/// <param name="y">The y co-ordinate value to examine</param>
		/// <returns>A generated <code>Rectangle</code> space based on the co-ordinates of the table</returns>
		public Rectangle CellRect(int x, int y)
		{
			Rectangle rect;

			rect = new Rectangle();
			// x and y index rows and that row's cells, and both must be in range. The rectangle is
			// relative to the table origin and uses sizes from the last Render.
			int i = 0;
			while (i < y) rect.Y += rows[i++].height;
			rect.Height = rows[i].height;
			int j = 0;
			while (j < x) rect.X += rows[i].cells[j++].width;
			rect.Width = rows[i].cells[j].width;
			return rect;
		}
	}
}
