/*
 * Holds formatting properties as a sparse map from CellProp keys to values, with lookups falling
 * back through a chain of parent formats to built-in defaults. Typed properties wrap GetProperty
 * and SetProperty and cast the stored objects, while composite ones such as Font, Padding, Margin
 * and BoxFrame read or write several keys at once. SetProperty raises PropertyChanging before and
 * PropertyChanged after a real change, so listeners see each edit. HtmlStyle turns the entries set
 * on this format and the frame pens into an inline CSS style attribute.
 */
using System;
using System.Text;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Collections.Generic;

namespace Evdavik.FlowLayoutDoc
{
	/// <summary>
	/// Zusammenfassung für CellFormat.
	/// </summary>
	public class CellFormat
	{

		public delegate void PropertyChangedHandler(CellFormat sender, CellProp prop);

		public event PropertyChangedHandler PropertyChanged;

		/// <summary>
		/// Raised after a key has been stored or removed; overrides can add their own handling.
		/// </summary>
		public virtual void OnPropertyChanged(CellProp prop)
		{
			if (PropertyChanged != null)
				PropertyChanged(this, prop);
		}


		public delegate void PropertyChangingHandler(CellFormat sender, CellProp prop, object value);

		public event PropertyChangingHandler PropertyChanging;

		/// <summary>
		/// Raised before a new value is stored, carrying that value; a removal does not raise it.
		/// </summary>
		public virtual void OnPropertyChanging(CellProp prop, object value)
		{
			if (PropertyChanging != null)
				PropertyChanging(this, prop, value);
		}

		/// <summary>
		/// Vorbelegte Eigenschaften
		/// </summary>
		protected Dictionary<CellProp, object> prop;
		/// <summary>
		/// Format consulted for keys not set here; null ends the chain at the defaults.
		/// </summary>
		protected CellFormat parent;

		/// <summary>
		/// The property map stays null until a first non-null value is set.
		/// </summary>
		public CellFormat()
		{
			parent = null;
			prop = null;
		}

		public CellFormat(CellFormat parent)
		{
			this.parent = parent;
			prop = null;
		}

		/// <summary>
		/// Takes the given dictionary itself, so this format and the caller share its entries.
		/// </summary>
		protected CellFormat(Dictionary<CellProp, object> ht, CellFormat parent)
		{
			prop = ht;
			this.parent = parent;
		}

		/// <summary>
		/// Copies only entries set on r itself, overwriting matching keys and keeping others;
		/// entries are assigned directly, so no events fire and reference values such as pens and
		/// brushes are shared. A null r changes nothing.
		/// </summary>
		public void CopyPropertiesFrom(CellFormat r)
		{

			if (r != null)
			{
				if (prop == null)
				{
					prop = new Dictionary<CellProp, object>();
				}
				if (r.prop != null)
				{
					foreach (CellProp p in r.prop.Keys)
					{
						prop[p] = r.prop[p];
					}
				}
			}
		}

		/// <summary>
		/// Null, not an empty collection, while nothing has been set.
		/// </summary>
		public ICollection<CellProp> Keys
		{
			get
			{
				return (prop != null) ? prop.Keys : null;
			}
		}
		private int test;
		public int Test
		{
			get
			{
				return test;
			}
			set
			{
				test = value;
			}
		}

		public CellFormat Parent
		{
			get
			{
				return parent;
			}
			set
			{
				if (value == this)
					throw new System.ArgumentException("Parent==this");
				parent = value;

			}
		}


		/// <summary>
		/// Shorthand for an inheriting lookup, used by the typed getters.
		/// </summary>
		protected object GetProperty(CellProp key)
		{
			return GetProperty(key, true);
		}



		/// <summary>
		/// Defaults for keys no format in the chain sets; keys not listed, such as the frame pens
		/// and formatstring, default to null. Sizes are boxed as float and paddings, margins, width
		/// and height as int, matching the getters' unboxing casts.
		/// </summary>
		protected static object GetDefaultProperty(CellProp key)
		{
			switch (key)
			{
				case CellProp.FontName:
					return "Arial";
				case CellProp.FontSize:
					return 10.0F;
				case CellProp.Bold:
				case CellProp.Italic:
				case CellProp.Underline:
					return false;
				case CellProp.Align:
					return ContentAlignment.TopLeft;
				case CellProp.TextColor:
					return Color.Black;
				case CellProp.brush:
					return System.Drawing.Brushes.White;
				case CellProp.leftpadding:
				case CellProp.toppadding:
				case CellProp.rightpadding:
				case CellProp.bottompadding:
					return 0;
				case CellProp.leftMargin:
				case CellProp.topMargin:
				case CellProp.rightMargin:
				case CellProp.bottomMargin:
					return 0;
				case CellProp.width:
				case CellProp.height:
					return 10;
				case CellProp.ReadOnly:
					return false;
				case CellProp.WordWrap:
					return false;

			}
			return null;
		}

		/// <summary>
		/// Lookup order is this format's own entry, then the parent's lookup, then the defaults;
		/// with inherit false only the own entry counts and a missing one gives null.
		/// </summary>
		public virtual object GetProperty(CellProp key, bool inherit)
		{
			if (prop != null && prop.ContainsKey(key))
				return prop[key];
			if (inherit)
				if (parent != null)
					return parent.GetProperty(key, inherit);
				else
					return GetDefaultProperty(key);
			return null;
		}

		/// <summary>
		/// A null value removes the own entry so the key inherits again; the map is created only
		/// for a non-null value.
		/// </summary>
		public virtual void SetProperty(CellProp key, object value)
		{
			if (prop == null && value != null)
			{
				prop = new Dictionary<CellProp, object>(5);
			}

			if (prop != null)
			{
				if (value == null)
				{
					// Removal raises only PropertyChanged, and nothing at all when the key was not
					// set here.
					if (prop.ContainsKey(key))
					{
						prop.Remove(key);
						OnPropertyChanged(key);
					}
				}
				else
				{
					object oldvalue;
					// Compares values, so setting the value already held fires no events.
					if (prop.TryGetValue(key, out oldvalue) && Equals(value, oldvalue))
						return;

					// Changing is raised while the old value is still in place.
					OnPropertyChanging(key, value);
					prop[key] = value;
					OnPropertyChanged(key);
				}
			}
		}

		public string fontname
		{
			get
			{
				return (string)GetProperty(CellProp.FontName);
			}
			set
			{
				SetProperty(CellProp.FontName, value);
			}
		}

		public float fontsize
		{
			get
			{
				// The unboxing cast needs FontSize stored as a float, as this setter and the Font
				// setter store it.
				return (float)GetProperty(CellProp.FontSize);
			}
			set
			{
				SetProperty(CellProp.FontSize, value);
			}
		}
		public bool Bold
		{
			get
			{
				return (bool)GetProperty(CellProp.Bold);
			}
			set
			{
				SetProperty(CellProp.Bold, value);
			}
		}

		public bool Italic
		{
			get
			{
				return (bool)GetProperty(CellProp.Italic);
			}
			set
			{
				SetProperty(CellProp.Italic, value);
			}

		}

		public bool Underline
		{
			get
			{
				return (bool)GetProperty(CellProp.Underline);
			}
			set
			{
				SetProperty(CellProp.Underline, value);
			}

		}
		public Color textcolor
		{
			get
			{
				return (Color)GetProperty(CellProp.TextColor);
			}
			set
			{
				SetProperty(CellProp.TextColor, value);
			}
		}
		public Brush foreground
		{
			get
			{
				// Builds a new brush from the text color on each read.
				return new SolidBrush((Color)GetProperty(CellProp.TextColor));
			}
		}
		public ContentAlignment align
		{
			get
			{
				return (ContentAlignment)GetProperty(CellProp.Align);
			}
			set
			{
				SetProperty(CellProp.Align, value);
			}
		}

		public StringAlignment HorzAlign
		{
			get
			{
				// Maps the column of the content alignment: Left to Near, Center to Center, Right
				// to Far; unknown values trip a debug assertion and fall back to Near.
				switch (align)
				{
					case ContentAlignment.TopLeft:
					case ContentAlignment.MiddleLeft:
					case ContentAlignment.BottomLeft:
						return StringAlignment.Near;
					case ContentAlignment.TopCenter:
					case ContentAlignment.MiddleCenter:
					case ContentAlignment.BottomCenter:
						return StringAlignment.Center;
					case ContentAlignment.TopRight:
					case ContentAlignment.MiddleRight:
					case ContentAlignment.BottomRight:
						return StringAlignment.Far;
					default:
						System.Diagnostics.Debug.Assert(false, "Unkown Harizontal Alignment");
						break;
				}
				return StringAlignment.Near;
			}
		}

		public StringAlignment VertAlign
		{
			get
			{

				// Maps the row of the content alignment: Top to Near, Middle to Center, Bottom to
				// Far.
				switch (align)
				{
					case ContentAlignment.TopLeft:
					case ContentAlignment.TopCenter:
					case ContentAlignment.TopRight:
						return StringAlignment.Near;
					case ContentAlignment.MiddleLeft:
					case ContentAlignment.MiddleCenter:
					case ContentAlignment.MiddleRight:
						return StringAlignment.Center;
					case ContentAlignment.BottomLeft:
					case ContentAlignment.BottomCenter:
					case ContentAlignment.BottomRight:
						return StringAlignment.Far;
					default:
						System.Diagnostics.Debug.Assert(false, "Unkown Harizontal Alignment");
						break;
				}
				return StringAlignment.Near;

			}
		}

		/// <summary>
		/// Returns the StringFormat as described by the cellformat instance
		/// </summary>
		public StringFormat StringFormat
		{
			get
			{
				// Each read builds a new StringFormat holding only the two alignments.
				StringFormat s = new System.Drawing.StringFormat();
				s.Alignment = HorzAlign;
				s.LineAlignment = VertAlign;
				return s;
			}
		}

		public FontStyle FontStyle()
		{
			System.Drawing.FontStyle s = System.Drawing.FontStyle.Regular;
			if (Bold)
				s |= System.Drawing.FontStyle.Bold;
			if (Italic)
				s |= System.Drawing.FontStyle.Italic;
			if (Underline)
				s |= System.Drawing.FontStyle.Underline;
			return s;
		}


		public Brush brush
		{
			get
			{
				return (System.Drawing.Brush)GetProperty(CellProp.brush);
			}
			set
			{
				SetProperty(CellProp.brush, value);
			}
		}

		public virtual Pen LeftFrame
		{
			get
			{
				return (Pen)GetProperty(CellProp.leftframe);
			}
			set
			{
				SetProperty(CellProp.leftframe, value);
			}
		}
		public virtual Pen RightFrame
		{
			get
			{
				return (Pen)GetProperty(CellProp.rightframe);
			}
			set
			{
				SetProperty(CellProp.rightframe, value);
			}
		}
		public virtual Pen TopFrame
		{
			get
			{
				return (Pen)GetProperty(CellProp.topframe);
			}
			set
			{
				SetProperty(CellProp.topframe, value);
			}
		}

		public virtual Pen BottomFrame
		{
			get
			{
				return (Pen)GetProperty(CellProp.bottomframe);
			}
			set
			{
				SetProperty(CellProp.bottomframe, value);
			}
		}



		public Pen BoxFrame
		{
			get
			{
				// Pens are compared by reference, so only the very same Pen object on all four
				// sides is reported; separate pens that look alike give null, and four unset sides
				// give null as well.
				if ((LeftFrame == TopFrame) && (TopFrame == RightFrame) && (RightFrame == BottomFrame))
					return LeftFrame;
				return null;
			}
			set
			{
				// Passing null clears all four sides so they inherit again.
				SetProperty(CellProp.leftframe, value);
				SetProperty(CellProp.topframe, value);
				SetProperty(CellProp.rightframe, value);
				SetProperty(CellProp.bottomframe, value);
			}
		}

		public virtual int LeftPadding
		{
			get
			{
				// The unboxing cast needs a boxed int, so a value stored through AllPadding, which
				// takes object, must be an int for this getter.
				return (int)GetProperty(CellProp.leftpadding);
			}
			set
			{
				SetProperty(CellProp.leftpadding, value);
			}
		}
		public virtual int RightPadding
		{
			get
			{
				return (int)GetProperty(CellProp.rightpadding);
			}
			set
			{
				SetProperty(CellProp.rightpadding, value);
			}
		}
		public virtual int TopPadding
		{
			get
			{
				return (int)GetProperty(CellProp.toppadding);
			}
			set
			{
				SetProperty(CellProp.toppadding, value);
			}
		}
		public virtual int BottomPadding
		{
			get
			{
				return (int)GetProperty(CellProp.bottompadding);
			}
			set
			{
				SetProperty(CellProp.bottompadding, value);
			}
		}

		public object AllPadding
		{
			get
			{
				// Returns the common padding boxed, or null when the sides differ.
				if ((LeftPadding == TopPadding) && (TopPadding == RightPadding) && (RightPadding == BottomPadding))
					return LeftPadding;
				return null;
			}
			set
			{
				SetProperty(CellProp.leftpadding, value);
				SetProperty(CellProp.toppadding, value);
				SetProperty(CellProp.rightpadding, value);
				SetProperty(CellProp.bottompadding, value);
			}
		}

		public System.Windows.Forms.Padding Padding
		{
			get
			{
				return new System.Windows.Forms.Padding(LeftPadding, TopPadding, RightPadding, BottomPadding);
			}
			set
			{
				LeftPadding = value.Left;
				RightPadding = value.Right;
				TopPadding = value.Top;
				BottomPadding = value.Bottom;

			}
		}




		public virtual int LeftMargin
		{
			get
			{
				return (int)GetProperty(CellProp.leftMargin);
			}
			set
			{
				SetProperty(CellProp.leftMargin, value);
			}
		}
		public virtual int RightMargin
		{
			get
			{
				return (int)GetProperty(CellProp.rightMargin);
			}
			set
			{
				SetProperty(CellProp.rightMargin, value);
			}
		}
		public virtual int TopMargin
		{
			get
			{
				return (int)GetProperty(CellProp.topMargin);
			}
			set
			{
				SetProperty(CellProp.topMargin, value);
			}
		}
		public virtual int BottomMargin
		{
			get
			{
				return (int)GetProperty(CellProp.bottomMargin);
			}
			set
			{
				SetProperty(CellProp.bottomMargin, value);
			}
		}

		public object AllMargin
		{
			get
			{
				if ((LeftMargin == TopMargin) && (TopMargin == RightMargin) && (RightMargin == BottomMargin))
					return LeftMargin;
				return null;
			}
			set
			{
				SetProperty(CellProp.leftMargin, value);
				SetProperty(CellProp.topMargin, value);
				SetProperty(CellProp.rightMargin, value);
				SetProperty(CellProp.bottomMargin, value);
			}
		}

		public System.Windows.Forms.Padding Margin
		{
			get
			{
				return new System.Windows.Forms.Padding(LeftMargin, TopMargin, RightMargin, BottomMargin);
			}
			set
			{
				LeftMargin = value.Left;
				RightMargin = value.Right;
				TopMargin = value.Top;
				BottomMargin = value.Bottom;

			}
		}

		public Font Font
		{
			get
			{
				// Each read creates a new Font from the inherited name, size and style.
				return new Font(fontname, fontsize, FontStyle());
			}
			set
			{
				// The size is stored in points, so a font measured in another unit is converted;
				// all five keys become set on this format.
				SetProperty(CellProp.FontName, value.Name);
				SetProperty(CellProp.FontSize, value.SizeInPoints);
				SetProperty(CellProp.Italic, value.Italic);
				SetProperty(CellProp.Bold, value.Bold);
				SetProperty(CellProp.Underline, value.Underline);
			}
		}

		public Font ScaledFont(float scale, float minsize)
		{
			// Example: size 10, scale 0.5 and minsize 6 give max(5, 6) = 6 points.
			return new Font(fontname, Math.Max(fontsize * scale, minsize), FontStyle());
		}

		public virtual string FormatString
		{
			get
			{
				return (string)GetProperty(CellProp.formatstring);
			}
			set
			{
				SetProperty(CellProp.formatstring, value);
			}
		}

		public bool ReadOnly
		{
			get
			{
				return (bool)GetProperty(CellProp.ReadOnly);
			}
			set
			{
				SetProperty(CellProp.ReadOnly, value);
			}
		}
		public bool WordWrap
		{
			get
			{
				return (bool)GetProperty(CellProp.WordWrap);
			}
			set
			{
				SetProperty(CellProp.WordWrap, value);
			}
		}

		public void SetSuperscript(bool enable)
		{
			if (enable)
			{
				// Reads the inherited size and stores the result here, e.g. an inherited 10
				// becomes an own 8; disabling adds 2 back instead of removing the key, so calls
				// must come in pairs.
				fontsize -= 2;
				BottomPadding = 4;
				LeftPadding = 2;
			}
			else
			{
				fontsize += 2;
				BottomPadding = 0;
				LeftPadding = 0;
			}
		}

		public void SetSubscript(bool enable)
		{
			if (enable)
			{
				fontsize -= 4;
				// Top padding changes relative to its current value, so enabling twice adds 16 and
				// each disable subtracts 8.
				TopPadding += 8;
				LeftPadding = 0;
			}
			else
			{
				fontsize += 4;
				TopPadding -= 8;
				LeftPadding = 0;
			}
		}


		/// <summary>
		/// Writes only properties set on this format itself, not inherited ones, except the border
		/// pens, which go through the inheriting getters; returns the attribute with a leading
		/// space, or an empty string when nothing was written.
		/// </summary>
		public string HtmlStyle(bool withborder)
		{
			StringBuilder s = new StringBuilder();

			if (prop != null)
			{
				if (prop.ContainsKey(CellProp.FontName))
				{

					s.AppendFormat("font-family:{0}; ", prop[CellProp.FontName]);
				}
				if (prop.ContainsKey(CellProp.FontSize))
				{

					// The float is formatted with the invariant culture, so the CSS always uses a
					// period as decimal separator.
					s.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "font-size:{0}pt; ", (float)prop[CellProp.FontSize]);
				}
				if (prop.ContainsKey(CellProp.Bold))
				{
					// 400 is the CSS value of normal weight.
					s.AppendFormat("font-weight:{0}; ", ((bool)prop[CellProp.Bold]) ? "bold" : "400");
				}
				if (prop.ContainsKey(CellProp.Italic))
				{
					s.AppendFormat("font-style:{0}; ", ((bool)prop[CellProp.Italic]) ? "italic" : "normal");
				}
				if (prop.ContainsKey(CellProp.Underline))
				{
					s.AppendFormat("text-decoration:{0}; ", ((bool)prop[CellProp.Underline]) ? "underline" : "none");
				}

				if (prop.ContainsKey(CellProp.Align))
				{
					string horz;
					string vert;
					switch ((ContentAlignment)prop[CellProp.Align])
					{
						case ContentAlignment.TopLeft:
							horz = "left"; vert = "top"; break;
						case ContentAlignment.TopCenter:
							horz = "center"; vert = "top"; break;
						case ContentAlignment.TopRight:
							horz = "right"; vert = "top"; break;
						case ContentAlignment.MiddleLeft:
							horz = "left"; vert = "middle"; break;
						case ContentAlignment.MiddleCenter:
							horz = "center"; vert = "middle"; break;
						case ContentAlignment.MiddleRight:
							horz = "right"; vert = "middle"; break;
						case ContentAlignment.BottomLeft:
							horz = "left"; vert = "bottom"; break;
						case ContentAlignment.BottomCenter:
							horz = "center"; vert = "bottom"; break;
						case ContentAlignment.BottomRight:
							horz = "right"; vert = "bottom"; break;
						default:
							horz = "left"; vert = "top"; break;
					}
					s.AppendFormat("vertical-align:{0}; text-align:{1}; ", vert, horz);
				}
				if (prop.ContainsKey(CellProp.TextColor))
				{
					s.AppendFormat("color:{0}; ", HtmlColor((Color)prop[CellProp.TextColor]));
				}
				if (prop.ContainsKey(CellProp.brush))
				{
					Brush b = (Brush)prop[CellProp.brush];
					// Only a solid brush has a single color to write as background; other brushes
					// are left out.
					if (b is SolidBrush)
					{
						s.AppendFormat("background-color:{0}; ", HtmlColor(((SolidBrush)b).Color));
					}
				}
			}
			if (withborder)
			{
				// One shorthand border is written when all sides share one pen, otherwise one
				// declaration per side.
				if (BoxFrame != null)
				{
					s.Append(borderstyle(LeftFrame, ""));
				}
				else
				{
					s.Append(borderstyle(LeftFrame, "-left"));
					s.Append(borderstyle(TopFrame, "-top"));
					s.Append(borderstyle(RightFrame, "-right"));
					s.Append(borderstyle(BottomFrame, "-bottom"));
				}
			}
			if (s.Length > 0)
			{
				// Trim drops the trailing space after the last declaration.
				return string.Format(" style=\"{0}\"", s.ToString().Trim());
			}
			else
			{
				return string.Empty;
			}
		}

		private static string borderstyle(Pen p, string stylename)
		{
			// Only solid-color pens are written; a null or patterned pen gives an empty string.
			if ((p != null) && (p.PenType == PenType.SolidColor))
			{
				Color c = p.Color;
				// An empty color or a zero width is written as no border.
				if (c.IsEmpty || (p.Width == 0f))
				{
					return string.Format("border{0}:none; ", stylename);
				}
				string dash;
				// CSS has fewer line styles here: DashDot maps to dashed and DashDotDot to dotted.
				switch (p.DashStyle)
				{
					case System.Drawing.Drawing2D.DashStyle.Dash:
					case System.Drawing.Drawing2D.DashStyle.DashDot:
						dash = "dashed";
						break;
					case System.Drawing.Drawing2D.DashStyle.Dot:
					case System.Drawing.Drawing2D.DashStyle.DashDotDot:
						dash = "dotted";
						break;
					default:
						dash = "solid";
						break;
				}
				// The invariant culture keeps a period in fractional widths, e.g. 1.5px.
				return string.Format(System.Globalization.CultureInfo.InvariantCulture, "border{0}:{1} {2}px {3}; ", stylename, HtmlColor(p.Color), p.Width, dash);
			}
			return string.Empty;
		}
		private static string HtmlColor(System.Drawing.Color c)
		{
			// Drops the alpha byte: Color.Red is 0xFFFF0000 as ARGB, masking leaves 0xFF0000,
			// printed as #FF0000.
			return string.Format("#{0:X6}", c.ToArgb() & 0xffffff);
		}
	}
}
