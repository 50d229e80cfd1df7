/*
 * Stores per-cell formatting values in a hashtable keyed by CellProp. A lookup falls back to the
 * parent chain and finally to fixed defaults, so an object holds only what it overrides. The typed
 * properties are thin wrappers over GetProperty and SetProperty. SetProperty raises
 * PropertyChanging before a real change and PropertyChanged after it. Other members combine the
 * resolved values into new GDI+ objects (Font, StringFormat, SolidBrush, Margins). HtmlStyle turns
 * the locally stored values, plus the inherited frames, into an inline CSS style attribute.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Drawing2D;
using System.Collections;
using System.Text;
using System.Globalization;
using Evdavik.Formatting;

namespace Evdavik.Elements.Table
{
	// --------------------------------------------------------------
	// CellFormat: Darstellung einer Zelle mit Eigenschaftsvererbung
	// --------------------------------------------------------------
	public class CellFormat
	{
		// Propertychanging: Eigenschaft wird geändert (vor der Änderung)
		public delegate void PropertyChangingHandler(CellFormat sender,CellProp prop,object value);
		/// <summary>
		/// Raised only by SetProperty when a non-null value differs from the stored one, before it
		/// is stored; removing a key with null skips this event.
		/// </summary>
		public event PropertyChangingHandler PropertyChanging;

		// Propertychanged: Eigenschaft wurde geändert
		public delegate void PropertyChangedHandler(CellFormat sender,CellProp prop);
		/// <summary>
		/// Raised after a value is stored or removed, never for a set that leaves the table
		/// unchanged.
		/// </summary>
		public event PropertyChangedHandler PropertyChanged;

		// Konstruktion
		protected Hashtable prop;
		/// <summary>
		/// Asked by GetProperty whenever a key is not stored locally, recursively up the chain.
		/// </summary>
		protected CellFormat parent;

		// Ereignisauslösung
		public virtual void OnPropertyChanged(CellProp prop)
		{
			PropertyChanged?.Invoke(this,prop);
		}
		public virtual void OnPropertyChanging(CellProp prop,object value)
		{
			PropertyChanging?.Invoke(this,prop,value);
		}

		// Konstruktion ohne Vererbung
		public CellFormat()
		{
			parent = null;
			prop = null;
		}
		// Konstruktion mit Vererbung
		public CellFormat(CellFormat parent)
		{
			this.parent = parent;
			prop = null;
		}
		// Konstruktion mit Vererbung und gegebener Hashtable (für Units)
		protected CellFormat(Hashtable ht,CellFormat parent)
		{
			// The given table is kept by reference, so changes made through either object are
			// visible to both.
			prop = ht;
			this.parent = parent;
		}

		// kopiert die Eigenschaften von r und überschreibt die privaten Eigenschaften
		// (überschreibt auch Eigenschaften auf null)
		public void CopyPropertiesFrom(CellFormat r)
		{
			// A null source does nothing; keys that exist only here are kept, shared keys are
			// overwritten, and no change events are raised because the table is written directly.
			if (r != null)
			{
				// Created even when the source holds nothing, so Keys afterwards yields an empty
				// collection instead of null.
				if (prop == null) prop = new Hashtable();
				if (r.prop != null)
				{
					foreach (object key in r.prop.Keys)
					{
						prop[key] = r.prop[key];
					}
				}
			}
		}
		// gibt die Keys des internen Arrays, also nur alle privaten Eigenschaften zurück
		public ICollection Keys
		{
			// Null when nothing was set locally; inherited values and defaults are not included.
			get {return this.prop?.Keys;}
		}
		// Zugriff für alle Eigenschaften (vererbt wenn möglich)
		protected object GetProperty(CellProp key) { return GetProperty(key,true); }

		// gibt einen Default für nicht vorhandene Eigenschaften zurück
		protected static object GetDefaultProperty(CellProp key)
		{
			// End of the inheritance chain; frames and formatstring have no case here and resolve
			// to null.
			switch (key)
			{
				case CellProp.FontName :
					return (object)"Arial";
				case CellProp.FontSize :
					return (object)10.0f;
				case CellProp.Bold :
				case CellProp.Italic :
				case CellProp.Underline :
					return (object)false;
				case CellProp.Align :
					return (object)ContentAlignment.TopLeft;
				case CellProp.TextColor :
					return (object)Color.Black;
				case CellProp.brush :
					return (object)Brushes.White;
				case CellProp.leftpadding :
				case CellProp.toppadding :
				case CellProp.rightpadding :
				case CellProp.bottompadding :
					return (object)0;
				case CellProp.width :
				case CellProp.height :
					return (object)10;
				case CellProp.ReadOnly :
					return (object)false;
				case CellProp.WordWrap :
					return (object)false;
				default :
					return null;
			}
		}
		// Zugriff für alle Eigenschaften, optional mit Vererbung
		public virtual object GetProperty(CellProp key,bool inherit)
		{
			// ist der Key vorhanden?
			if ((prop != null) && prop.ContainsKey(key))
			{
				// A local value wins even when a parent also stores one.
				return prop[key];
			}
			else
			if (inherit)
			{
				if (parent != null)
				{
					// For example, a cell and its parent without FontSize and a root without
					// parent resolve to the default 10.0f.
					return parent.GetProperty(key,inherit);
				}
				return GetDefaultProperty(key);
			}
			// Without inheritance a missing key yields null, not the default.
			return null;
		}

		// Zugriff für alle Eigenschaften
		public virtual void SetProperty(CellProp key,object value)
		{
			// Setting null on an object without a table allocates nothing and changes nothing.
			if (prop == null) if (value != null) prop = new Hashtable(5);
			if (prop != null) 
			{
				if (value == null) 
				{
					// Removing the key lets the value fall back to the parent or default; the
					// event fires only if the key was actually stored.
					if (prop.Contains(key)) 
					{
						prop.Remove(key);
						OnPropertyChanged(key);
					}
				}
				else if (!Equals(prop[key],value))
				{
					// Hook for changing
					OnPropertyChanging(key,value);
					// Reached only when object.Equals finds the boxed values differ, so setting
					// Bold=false over a stored false raises nothing; a value equal to the
					// inherited one is still stored locally.
					prop[key] = value;
					OnPropertyChanged(key);
				}
			}
		}

		// FontName
		public string fontname
		{
			get
			{
				return (string)GetProperty(CellProp.FontName);
			}
			set
			{
				SetProperty(CellProp.FontName,value);
			}
		}

		// FontSize
		public float fontsize
		{
			get
			{
				// Unboxing requires a stored float; a value of another numeric type set through
				// SetProperty would make this cast throw.
				return (float)GetProperty(CellProp.FontSize);
			}
			set
			{
				SetProperty(CellProp.FontSize,value);
			}
		}

		// Bold
		public bool Bold
		{
			get
			{
				return (bool)GetProperty(CellProp.Bold);
			}
			set
			{
				SetProperty(CellProp.Bold,value);
			}
		}

		// Italic
		public bool Italic
		{
			get
			{
				return (bool)GetProperty(CellProp.Italic);
			}
			set
			{
				SetProperty(CellProp.Italic,value);
			}
		}

		// Underline
		public bool Underline
		{
			get
			{
				return (bool)GetProperty(CellProp.Underline);
			}
			set
			{
				SetProperty(CellProp.Underline,value);
			}
		}

		// TextColor
		public Color textcolor
		{
			get
			{
				return (Color)GetProperty(CellProp.TextColor);
			}
			set
			{
				SetProperty(CellProp.TextColor,value);
			}
		}

		// liefert den Schreibpinsel auf Basis der textcolor-Eigenschaft zurück
		public Brush foreground
		{
			get
			{
				// A new SolidBrush is created on every read and belongs to the caller.
				return new SolidBrush((Color)GetProperty(CellProp.TextColor));
			}
		}

		// Align
		public ContentAlignment align
		{
			get
			{
				return (ContentAlignment)GetProperty(CellProp.Align);
			}
			set
			{
				SetProperty(CellProp.Align,value);
			}
		}
		// Horzalign holt den horizontalen Teil aus der Align-Eigenschaft
		public StringAlignment HorzAlign
		{
			get
			{
				// For example MiddleRight gives Far; all Left values and anything unmatched give
				// Near.
				switch (align)
				{
					case ContentAlignment.TopCenter :
					case ContentAlignment.MiddleCenter :
					case ContentAlignment.BottomCenter :
						return StringAlignment.Center;
					case ContentAlignment.TopRight :
					case ContentAlignment.MiddleRight :
					case ContentAlignment.BottomRight :
						return StringAlignment.Far;
					default :
						return StringAlignment.Near;
				}
			}
		}
		// Vertalign holt den vertikalen Teil aus der Align-Eigenschaft
		public StringAlignment VertAlign
		{
			get
			{
				// For example BottomCenter gives Far; Top values and anything unmatched give Near.
				switch (align)
				{
					case ContentAlignment.MiddleLeft :
					case ContentAlignment.MiddleCenter :
					case ContentAlignment.MiddleRight :
						return StringAlignment.Center;
					case ContentAlignment.BottomLeft :
					case ContentAlignment.BottomCenter :
					case ContentAlignment.BottomRight :
						return StringAlignment.Far;
					default :
						return StringAlignment.Near;
				}
			}
		}
		// Stringformat liefert das .NET Stringformat
		public StringFormat StringFormat
		{
			get
			{
				return new StringFormat{ Alignment = HorzAlign, LineAlignment = VertAlign };
			}
		}

		// Fontstyle erzeugt einen FontStyle aus den verschiedenen Eigenschaften
		public FontStyle FontStyle()
		{
			// Flags are OR-ed, so Bold and Underline set gives Bold|Underline.
			FontStyle result = System.Drawing.FontStyle.Regular;
			if (Bold) result |= System.Drawing.FontStyle.Bold;
			if (Italic) result |= System.Drawing.FontStyle.Italic;
			if (Underline) result |= System.Drawing.FontStyle.Underline;
			return result;
		}

		// Hintergrundbrush
		public Brush brush
		{
			get
			{
				return (Brush)GetProperty(CellProp.brush);
			}
			set
			{
				SetProperty(CellProp.brush,value);
			}
		}

		// Frames
		public virtual Pen LeftFrame
		{
			get
			{
				return (Pen)GetProperty(CellProp.leftframe);
			}
			set
			{
				SetProperty(CellProp.leftframe,value);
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
				SetProperty(CellProp.rightframe,value);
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
				SetProperty(CellProp.topframe,value);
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
				SetProperty(CellProp.bottomframe,value);
			}
		}
		// BoxFrame liest die Rahmen (-> null wenn nicht alle Rahmen gleich sind, nur get)
		public Pen BoxFrame
		{
			get
			{
				// Pens are compared by reference, so the frames count as equal only when all four
				// are the same Pen instance; four null frames also return null.
				if ((LeftFrame != TopFrame) ||
					(TopFrame != RightFrame) ||
					(RightFrame != BottomFrame))
				{
					return null;
				}
				else
				{
					return LeftFrame;
				}
			}
			set
			{
				// Each side is set separately, so up to four pairs of change events are raised.
				SetProperty(CellProp.leftframe,value);
				SetProperty(CellProp.topframe,value);
				SetProperty(CellProp.rightframe,value);
				SetProperty(CellProp.bottomframe,value);
			}
		}

		// Padding
		public virtual int LeftPadding
		{
			get
			{
				return (int)GetProperty(CellProp.leftpadding);
			}
			set
			{
				SetProperty(CellProp.leftpadding,value);
			}
		}

		// Padding
		public virtual int RightPadding
		{
			get
			{
				return (int)GetProperty(CellProp.rightpadding);
			}
			set
			{
				SetProperty(CellProp.rightpadding,value);
			}
		}

		// Padding
		public virtual int TopPadding
		{
			get
			{
				return (int)GetProperty(CellProp.toppadding);
			}
			set
			{
				SetProperty(CellProp.toppadding,value);
			}
		}

		// Padding
		public virtual int BottomPadding
		{
			get
			{
				return (int)GetProperty(CellProp.bottompadding);
			}
			set
			{
				SetProperty(CellProp.bottompadding,value);
			}
		}

		// AllPadding ... alle Rands auf gleichen Wert setzen bzw. Abfragen ob alle gleich sind,
		// wenn nicht dann wird null zurückgegeben
		public object AllPadding
		{
			get
			{
				// Boxed int result; with all four defaults of 0 this returns 0.
				if ((LeftPadding != TopPadding) ||
					(TopPadding != RightPadding) ||
					(RightPadding != BottomPadding))
				{
					return null;
				}
				else
				{
					return LeftPadding;
				}
			}
			set
			{
				// The boxed value is stored as given and must be an int for the padding getters to
				// unbox it; null removes all four local paddings.
				SetProperty(CellProp.leftpadding,value);
				SetProperty(CellProp.toppadding,value);
				SetProperty(CellProp.rightpadding,value);
				SetProperty(CellProp.bottompadding,value);
			}
		}

		// Padding
		public Margins Padding
		{
			get
			{
				// Margins takes left, right, top, bottom in that order.
				return new Margins(LeftPadding,RightPadding,TopPadding,BottomPadding);
			}
			set
			{
				// Assigned through the virtual properties, so overrides in derived classes apply.
				LeftPadding = value.Left;
				RightPadding = value.Right;
				TopPadding = value.Top;
				BottomPadding = value.Bottom;
			}
		}

		// Fonteigenschaft (Set kopiert noch keine Skalierung mit!)
		public System.Drawing.Font Font
		{
			get
			{
				return new System.Drawing.Font(fontname,fontsize,FontStyle());
			}
			set
			{
				// Only name, size and the three style flags are taken; other Font settings such as
				// Strikeout are not stored.
				SetProperty(CellProp.FontName,value.Name);
				SetProperty(CellProp.FontSize,value.Size);
				SetProperty(CellProp.Italic,value.Italic);
				SetProperty(CellProp.Bold,value.Bold);
				SetProperty(CellProp.Underline,value.Underline);
			}
		}

		// scaled font bestimmt die Fonteigenschaften unter Berücksichtigung der fontsizes
		public System.Drawing.Font ScaledFont(float scale,float minsize)
		{
			// For example fontsize 10, scale 0.5 and minsize 6 give Math.Max(5,6) = 6.
			return new System.Drawing.Font(fontname,Math.Max(fontsize*scale,minsize),FontStyle());
		}

		// Formatstring der Zelle: wird  dieser nicht überschrieben wird von der Parentelle der
		// Formatstring genutzt. Wurde keine Eigenschaft formatstring gesetzt wird null
		// zurückgegeben.
		public virtual INumberConvertible<double> FormatString
		{
			get
			{
				// Default is null, so this returns null when no object in the chain sets it.
				return (INumberConvertible<double>)GetProperty(CellProp.formatstring);
			}
			set
			{
				SetProperty(CellProp.formatstring,value);
			}
		}

		// ReadOnly-Eigenschaft
		public bool ReadOnly
		{
			get
			{
				return (bool)GetProperty(CellProp.ReadOnly);
			}
			set
			{
				SetProperty(CellProp.ReadOnly,value);
			}
		}

		// WordWrap-Eigenschaft
		public bool WordWrap
		{
			get
			{
				return (bool)GetProperty(CellProp.WordWrap);
			}
			set
			{
				SetProperty(CellProp.WordWrap,value);
			}
		}

		// HtmlStyle baut style-Attribute für html-Export
		public string HtmlStyle(bool withborder)
		{
			StringBuilder result = new StringBuilder();
			// Only locally stored values are written here, not inherited ones or defaults.
			if (prop != null)
			{
				// Font
				if (prop.ContainsKey(CellProp.FontName)) result.AppendFormat("font-family:{0}; ",prop[CellProp.FontName]);
				// InvariantCulture keeps a decimal point, e.g. 10.5 becomes "font-size:10.5pt; ".
				if (prop.ContainsKey(CellProp.FontSize)) result.AppendFormat(CultureInfo.InvariantCulture,"font-size:{0}pt; ",(float)prop[CellProp.FontSize]);
				// Non-bold is written as the numeric weight 400.
				if (prop.ContainsKey(CellProp.Bold)) result.AppendFormat("font-weight:{0}; ",((bool)prop[CellProp.Bold])?"bold":"400");
				if (prop.ContainsKey(CellProp.Italic)) result.AppendFormat("font-style:{0}; ",((bool)prop[CellProp.Italic])?"italic":"normal");
				if (prop.ContainsKey(CellProp.Underline)) result.AppendFormat("text-decoration:{0}; ",((bool)prop[CellProp.Underline])?"underline":"none");
				if (prop.ContainsKey(CellProp.Align))
				{
					string vert,horz;
					// TopLeft and any unmatched value map to left and top.
					switch ((ContentAlignment)prop[CellProp.Align])
					{
						case ContentAlignment.TopCenter :
							horz = "center";
							vert = "top"; break;
						case ContentAlignment.TopRight :
							horz = "right";
							vert = "top"; break;
						case ContentAlignment.MiddleLeft :
							horz = "left";
							vert = "middle"; break;
						case ContentAlignment.MiddleCenter :
							horz = "center";
							vert = "middle"; break;
						case ContentAlignment.MiddleRight :
							horz = "right";
							vert = "middle"; break;
						case ContentAlignment.BottomLeft :
							horz = "left";
							vert = "bottom"; break;
						case ContentAlignment.BottomCenter :
							horz = "center";
							vert = "bottom"; break;
						case ContentAlignment.BottomRight :
							horz = "right";
							vert = "bottom"; break;
						default :
							horz = "left";
							vert = "top"; break;
					}
					result.AppendFormat("vertical-align:{0}; text-align:{1}; ",vert,horz);
				}
				if (prop.ContainsKey(CellProp.TextColor)) result.AppendFormat("color:{0}; ",HtmlColor((Color)prop[CellProp.TextColor]));
				if (prop.ContainsKey(CellProp.brush))
				{
					Brush z = (Brush)prop[CellProp.brush];
					// Brushes other than SolidBrush produce no background rule.
					if (z is SolidBrush)
					{
						result.AppendFormat("background-color:{0}; ",HtmlColor((((SolidBrush)z)).Color));
					}
				}
			}
			// Unlike the block above, frames are read with inheritance.
			if (withborder)
			{
				// When one Pen instance serves all four sides, a single shorthand border rule is
				// written.
				if (BoxFrame != null)
				{
					result.Append(borderstyle(LeftFrame,""));
				}
				else
				{
					result.Append(borderstyle(LeftFrame,"-left"));
					result.Append(borderstyle(TopFrame,"-top"));
					result.Append(borderstyle(RightFrame,"-right"));
					result.Append(borderstyle(BottomFrame,"-bottom"));
				}
			}
			// Trimming drops the trailing space, e.g. ` style="color:#FF0000;"`; the leading space
			// lets the result follow a tag name directly.
			if (result.Length>0) 
				return string.Format(" style=\"{0}\"",result.ToString().Trim());
			else
				return string.Empty;
		}

		// private: Rahmenstil
		private static string borderstyle(Pen p,string stylename)
		{
			// A null pen or one that is not a solid colour yields an empty string, so no rule is
			// written for that side.
			if (p != null)
			{
				if (p.PenType == PenType.SolidColor)
				{
					Color c = p.Color;
					// An empty colour or zero width is written as an explicit "none".
					if (c.IsEmpty || p.Width == 0)
					{
						return "border" + stylename + ":none; ";
					}
					string style;
					// Dot and DashDotDot map to dotted, Dash and DashDot to dashed, everything
					// else to solid.
					switch (p.DashStyle)
					{
						case DashStyle.Dot :
						case DashStyle.DashDotDot :
							style = "dotted"; break;
						case DashStyle.Dash :
						case DashStyle.DashDot :
							style = "dashed"; break;
						default :
							style = "solid"; break;
					}
					// For example a black pen of width 1 on the left side gives
					// "border-left:#000000 1px solid; ".
					return string.Format(CultureInfo.InvariantCulture,"border{0}:{1} {2}px {3}; ",stylename,HtmlColor(p.Color),p.Width,style);
				}
			}
			return string.Empty;
		}

		// private: Html-Farbe
		private static string HtmlColor(Color c)
		{
			// Masking keeps the low 24 bits and drops alpha, so Color.Red (ARGB FFFF0000) becomes
			// "#FF0000".
			return string.Format("#{0:X6}",c.ToArgb()&0xffffff);
		}
    }
}
