using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Windows.Forms;
using Evdavik.Formatting;

namespace Evdavik.BaseCtrl
{
	/// <summary>
	/// Base of the program's forms and panels: paints a vertical gradient FromColor→ToColor, or DefaultBackgroundImage when set.
	/// </summary>
	public class BaseControl : UserControl
	{
		public static Color FromColor = Color.White;
		public static Color ToColor = Color.White;
		public static Image DefaultBackgroundImage;
		/// <summary>Set for the demo version of the program: its input forms then cannot be edited (DisableDemo).</summary>
		public static bool isdemoversion;

		/// <summary>In the demo version the controls on c are disabled.</summary>
		public static void DisableDemo(Control c)
		{
			if (!isdemoversion) return;
			foreach (Control child in c.Controls) child.Enabled = false;
		}
		public void DisableDemo() => DisableDemo(this);

		private bool m_lockpaint;
		/// <summary>True while the controls are rebuilt: layout is suspended; false lays out and repaints once (037 FormVersicherungen).</summary>
		public bool LockPaint
		{
			get => m_lockpaint;
			set
			{
				if (m_lockpaint == value) return;
				m_lockpaint = value;
				if (value) SuspendLayout();
				else { ResumeLayout(true); Invalidate(true); }
			}
		}

		public BaseControl()
		{
			SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint, true);
			if (DefaultBackgroundImage != null) BackgroundImage = DefaultBackgroundImage;
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			if (BackgroundImage != null || Width <= 0 || Height <= 0) { base.OnPaintBackground(e); return; }
			using (Brush b = new LinearGradientBrush(ClientRectangle, FromColor, ToColor, LinearGradientMode.Vertical))
				e.Graphics.FillRectangle(b, ClientRectangle);
		}
	}

	/// <summary>The program's colour scheme; named colours (e.g. "MRC0") come from get_Item. A change raises PropertyChanged.</summary>
	public static class BaseColors
	{
		public static event PropertyChangedEventHandler PropertyChanged;

		static readonly Dictionary<string, Color> named = new Dictionary<string, Color>(StringComparer.OrdinalIgnoreCase)
		{
			[nameof(Background)] = Color.FromArgb(240, 244, 250), [nameof(LighterBackground)] = Color.FromArgb(246, 248, 252),
			[nameof(LightestBackground)] = Color.White, [nameof(DarkBackground)] = Color.FromArgb(170, 185, 210),
			[nameof(ContrastBackground)] = Color.FromArgb(210, 222, 240), [nameof(Foreground)] = Color.Black,
			[nameof(LighterForeground)] = Color.DimGray, [nameof(ButtonBackgroundColor)] = SystemColors.Control,
			[nameof(ButtonForegroundColor)] = SystemColors.ControlText,
			["MRC0"] = Color.FromArgb(0, 176, 80), ["MRC1"] = Color.FromArgb(96, 200, 80), ["MRC2"] = Color.FromArgb(146, 208, 80),
			["MRC3"] = Color.FromArgb(200, 220, 60), ["MRC4"] = Color.FromArgb(255, 230, 0), ["MRC5"] = Color.FromArgb(255, 192, 0),
			["MRC6"] = Color.FromArgb(255, 150, 0), ["MRC7"] = Color.FromArgb(255, 100, 0), ["MRC8"] = Color.FromArgb(255, 0, 0),
		};
		public static Color get_Item(string name) => named.TryGetValue(name, out Color c) ? c : Foreground;
		public static void set_Item(string name, Color value)
		{
			named[name] = value;
			PropertyChanged?.Invoke(null, new PropertyChangedEventArgs(name));
		}

		public static Color Background { get => get_Item(nameof(Background)); set => set_Item(nameof(Background), value); }
		public static Color LighterBackground { get => get_Item(nameof(LighterBackground)); set => set_Item(nameof(LighterBackground), value); }
		public static Color LightestBackground { get => get_Item(nameof(LightestBackground)); set => set_Item(nameof(LightestBackground), value); }
		public static Color DarkBackground { get => get_Item(nameof(DarkBackground)); set => set_Item(nameof(DarkBackground), value); }
		public static Color ContrastBackground { get => get_Item(nameof(ContrastBackground)); set => set_Item(nameof(ContrastBackground), value); }
		public static Color Foreground { get => named[nameof(Foreground)]; set => set_Item(nameof(Foreground), value); }
		public static Color LighterForeground { get => get_Item(nameof(LighterForeground)); set => set_Item(nameof(LighterForeground), value); }
		public static Color ButtonBackgroundColor { get => get_Item(nameof(ButtonBackgroundColor)); set => set_Item(nameof(ButtonBackgroundColor), value); }
		public static Color ButtonForegroundColor { get => get_Item(nameof(ButtonForegroundColor)); set => set_Item(nameof(ButtonForegroundColor), value); }
	}

	/// <summary>
	/// Text box for a double: shows the value formatted in the current culture (or through NumberFormat),
	/// parses what the user types on validation, checks the range and reports errors through ErrorProvider.
	/// </summary>
	public class DoubleBox : TextBox
	{
		public delegate void ValueValidatedEventHandler(double newvalue);
		public delegate void ValueChangedEventHandler(double newvalue);
		/// <summary>Raised when typed text was accepted.</summary>
		public event ValueValidatedEventHandler ValueValidated;
		/// <summary>Raised when the value changes, by the user or by SetDoubleValue.</summary>
		public event ValueChangedEventHandler ValueChanged;

		double m_value = double.NaN;
		INumberConvertible<double> m_format;

		public double MinValue { get; set; } = double.MinValue;
		public double MaxValue { get; set; } = double.MaxValue;
		public bool MinExclusive { get; set; }
		public bool MaxExclusive { get; set; }
		public bool AllowNull { get; set; }
		public double EmptyStringValue { get; set; } = double.NaN;
		public ErrorProvider ErrorProvider { get; set; }
		public bool AutoErrorProvider { get; set; }
		/// <summary>.NET format string used when no NumberFormat is set (null: the box's default).</summary>
		public string Format { get; set; }
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public teldarel.common.INumberFormatCluster NumberFormatCluster { get; set; }

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public INumberConvertible<double> NumberFormat
		{
			get => m_format ?? NumberFormatCluster?.Default;
			set { m_format = value; if (!double.IsNaN(m_value)) Text = FormatValue(m_value); }
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public double DoubleValue
		{
			get => m_value;
			set => SetDoubleValue(value);
		}

		/// <summary>The box value in percent (50) as a fraction (0.5); PercentBox and the percent fields of plain DoubleBoxes (076) use it.</summary>
		public void SetPercentValue(double fraction) => SetDoubleValue(fraction * 100);
		public bool GetPercentValue(out double fraction)
		{
			bool ok = GetDoubleValue(out double v);
			fraction = v / 100;
			return ok;
		}
		public virtual void SetDoubleValue(double value)
		{
			bool changed = !value.Equals(m_value);
			m_value = value;
			Text = double.IsNaN(value) ? "" : FormatValue(value);
			ErrorProvider?.SetError(this, "");
			if (changed) ValueChanged?.Invoke(value);
		}

		/// <summary>Parses the current text; false (and the last value the box gave) when it is no acceptable number.</summary>
		public bool GetDoubleValue(out double value)
		{
			if (TryParseValue(Text, out value)) { m_value = value; return true; }
			value = m_value;
			return false;
		}

		/// <summary>null empties the box.</summary>
		public void SetDoubleValue(double? value) => SetDoubleValue(value ?? double.NaN);

		protected virtual string DefaultFormat => "#,##0.##########";
		protected virtual string FormatValue(double value)
		{
			INumberConvertible<double> nf = NumberFormat;
			if (nf != null) return nf.Format(value);
			return value.ToString(Format ?? DefaultFormat, CultureInfo.CurrentCulture);
		}

		protected virtual bool ParseNumber(string text, out double value)
		{
			INumberConvertible<double> nf = NumberFormat;
			if (nf != null)
			{
				try { value = nf.Parse(text); return !double.IsNaN(value); }
				catch (Exception) { value = double.NaN; return false; }
			}
			return double.TryParse(text, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out value);
		}

		/// <summary>Text → value with the empty-text rule and the range check.</summary>
		public bool TryParseValue(string text, out double value)
		{
			text = (text ?? "").Trim();
			if (text.Length == 0)
			{
				value = EmptyStringValue;
				return AllowNull || !double.IsNaN(EmptyStringValue);
			}
			if (!ParseNumber(text, out value)) return false;
			if (value < MinValue || (MinExclusive && value == MinValue)) return false;
			if (value > MaxValue || (MaxExclusive && value == MaxValue)) return false;
			return true;
		}

		public string ErrorText { get; private set; } = "";

		protected override void OnValidating(CancelEventArgs e)
		{
			base.OnValidating(e);
			if (TryParseValue(Text, out double v))
			{
				ErrorText = "";
				ErrorProvider?.SetError(this, "");
				bool changed = !v.Equals(m_value);
				m_value = v;
				Text = double.IsNaN(v) ? "" : FormatValue(v);
				ValueValidated?.Invoke(v);
				if (changed) ValueChanged?.Invoke(v);
			}
			else
			{
				ErrorText = $"\"{Text}\" is no valid number in [{MinValue}, {MaxValue}]";
				ErrorProvider?.SetError(this, ErrorText);
			}
		}
	}

	/// <summary>
	/// A DoubleBox showing a percentage: the box value is in percent (50 for 50 %), Get/SetPercentValue use the fraction (0.5).
	/// </summary>
	public class PercentBox : DoubleBox
	{
		protected override string DefaultFormat => "#,##0.##";
		protected override string FormatValue(double value)
		{
			if (NumberFormat != null) return base.FormatValue(value);
			return base.FormatValue(value) + " " + CultureInfo.CurrentCulture.NumberFormat.PercentSymbol;
		}
		protected override bool ParseNumber(string text, out double value)
		{
			if (NumberFormat == null) text = text.Replace(CultureInfo.CurrentCulture.NumberFormat.PercentSymbol, "").Trim();
			return base.ParseNumber(text, out value);
		}
	}

	/// <summary>A DoubleBox for whole numbers.</summary>
	public class IntBox : DoubleBox
	{
		protected override string DefaultFormat => "#,##0";
		protected override bool ParseNumber(string text, out double value) => base.ParseNumber(text, out value) && value == Math.Round(value);
		public void SetIntValue(int value) => SetDoubleValue(value);
		public bool GetIntValue(out int value)
		{
			bool ok = GetDoubleValue(out double d);
			value = !double.IsNaN(d) ? (int)d : 0;
			return ok;
		}
	}

	/// <summary>Flat button in the program's button colours; data is what the button stands for (e.g. a tree node).</summary>
	public class FlatButton : Button
	{
		public object data;

		public FlatButton()
		{
			FlatStyle = FlatStyle.Flat;
			BackColor = BaseColors.ButtonBackgroundColor;
			ForeColor = BaseColors.ButtonForegroundColor;
		}

		public FlatButton(string text, object data, int left, int top, int width, int height, int index) : this()
		{
			Text = text;
			this.data = data;
			Bounds = new Rectangle(left, top, width, height);
			TabIndex = index;
		}
	}

	/// <summary>A FlatButton standing for a T.</summary>
	public class FlatButton<T> : FlatButton
	{
		public new T data;

		public FlatButton(string text, T data, int left, int top, int width, int height, int index) : base(text, data, left, top, width, height, index)
		{
			this.data = data;
		}
	}

	/// <summary>A button standing for a T (e.g. the list entry it acts on).</summary>
	public class DataButton<T> : Button
	{
		public T data;
	}

	/// <summary>A group of radio buttons, each standing for a value of T; check gets/sets the value of the checked one.</summary>
	public class RadioCollection<T>
	{
		public delegate void clickedEventHandler();
		public event clickedEventHandler clicked;
		readonly Dictionary<RadioButton, T> m_values = new Dictionary<RadioButton, T>();
		public List<RadioButton> Buttons { get; } = new List<RadioButton>();
		readonly bool? m_autocheck;

		public RadioCollection() { }
		/// <summary>autocheck false: a click does not check a button by itself (037 MonitoringCycle, 033 MultiRadioControl).</summary>
		public RadioCollection(bool autocheck) { m_autocheck = autocheck; }
		public RadioCollection(int capacity, bool autocheck) : this(autocheck) { Buttons.Capacity = capacity; }

		public void add(RadioButton button, T value)
		{
			if (m_autocheck.HasValue) button.AutoCheck = m_autocheck.Value;
			Buttons.Add(button);
			m_values[button] = value;
			button.Click += (s, e) => clicked?.Invoke();
		}
		public void Clear()
		{
			Buttons.Clear();
			m_values.Clear();
		}

		/// <summary>The value of the checked button (default(T) if none); setting checks the button(s) with that value.</summary>
		public T check
		{
			get
			{
				foreach (RadioButton b in Buttons)
					if (b.Checked) return m_values[b];
				return default(T);
			}
			set
			{
				foreach (RadioButton b in Buttons)
					b.Checked = EqualityComparer<T>.Default.Equals(m_values[b], value);
			}
		}
	}
}

namespace Evdavik.Styles
{
	/// <summary>
	/// Styler of a single control: shows the style menu on a click into the info marker and a hand cursor over it;
	/// the subclass paints the marker and takes the value back (e.g. on Validating).
	/// </summary>
	public abstract class ControlStyler : BaseStyler
	{
		protected Control m_owner;
		public ControlStyler(Control owner)
		{
			m_owner = owner;
			owner.MouseClick += OnMouseClick;
			owner.MouseMove += OnMouseMove;
		}
		protected override void UpdateFont()
		{
			FontStyle newstyle = m_data.stylevalue.inherited ? FontStyle.Italic : FontStyle.Regular;
			if (m_owner.Font.Style != newstyle) m_owner.Font = new Font(m_owner.Font, newstyle);
		}
		protected override void ShowContextMenu(Point location) => MyContextMenu.Show(m_owner, location);
		protected override void OnMouseMove(object sender, MouseEventArgs e)
		{
			m_owner.Cursor = InfoRegion.IsVisible(e.Location) ? Cursors.Hand : DefaultCursor;
		}
		protected override void OnMouseClick(object sender, MouseEventArgs e)
		{
			if (InfoRegion.IsVisible(e.Location)) ShowContextMenu(MenuLocation);
		}
	}
}

namespace Evdavik.BaseCtrl
{
	/// <summary>Something (e.g. a tree node) that names its help page: this[child] gives the help URL, this[""] its own.</summary>
	public interface IHelpPage
	{
		string this[string child] { get; }
	}
}

namespace Evdavik.BaseCtrl
{
	/// <summary>The Windows clipboard's "HTML Format" (CF_HTML).</summary>
	public static class HtmlFormat
	{
		/// <summary>
		/// Wraps an HTML fragment between pre and post (e.g. "&lt;HTML&gt;&lt;BODY&gt;" … "&lt;/BODY&gt;&lt;/HTML&gt;") and puts the
		/// CF_HTML header before it, whose offsets count UTF-8 bytes.
		/// </summary>
		public static string HTMLClipboardText(string fragment, string pre, string post)
		{
			const string header = "Version:0.9\r\nStartHTML:{0:D10}\r\nEndHTML:{1:D10}\r\nStartFragment:{2:D10}\r\nEndFragment:{3:D10}\r\n";
			const string start = "<!--StartFragment-->", end = "<!--EndFragment-->";
			var utf8 = System.Text.Encoding.UTF8;
			int headerlength = string.Format(header, 0, 0, 0, 0).Length;
			int startfragment = headerlength + utf8.GetByteCount(pre + start);
			int endfragment = startfragment + utf8.GetByteCount(fragment);
			int endhtml = endfragment + utf8.GetByteCount(end + post);
			return string.Format(header, headerlength, endhtml, startfragment, endfragment) + pre + start + fragment + end + post;
		}
	}
}

namespace Evdavik.BaseCtrl
{
	/// <summary>
	/// Opens linked documents (files, web pages) with the program the system has for them; as an item handler it
	/// opens its link when its menu item is clicked.
	/// </summary>
	public class DocumentLinkItemHandler
	{
		readonly string m_link;

		public DocumentLinkItemHandler(ToolStripItem item, string link)
		{
			m_link = link;
			item.Click += (s, e) => OpenDocument(m_link);
		}

		/// <summary>A relative path is taken from the program's folder; failures go to the error handler.</summary>
		public static void OpenDocument(string path)
		{
			if (string.IsNullOrEmpty(path)) return;
			try
			{
				string target = path;
				if (!Uri.IsWellFormedUriString(path, UriKind.Absolute) && !System.IO.Path.IsPathRooted(path))
					target = System.IO.Path.Combine(Application.StartupPath, path);
				System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(target) { UseShellExecute = true });
			}
			catch (Exception e)
			{
				Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(e);
			}
		}
	}
}

namespace Evdavik.BaseCtrl
{
	public static class DoubleBoxNullableExtension
	{
		/// <summary>Nullable form of GetDoubleValue: an empty box (when AllowNull) gives null.</summary>
		public static bool GetDoubleValue(this DoubleBox box, out double? value)
		{
			value = null;
			if (box.AllowNull && string.IsNullOrWhiteSpace(box.Text)) return true;
			if (!box.GetDoubleValue(out double v)) return false;
			value = double.IsNaN(v) ? (double?)null : v;
			return true;
		}
	}
}

namespace Evdavik.BaseCtrl
{
	/// <summary>Add as an extension (not a member) so VB, which ignores case, sees only RadioCollection.add.</summary>
	public static class RadioCollectionExtension
	{
		public static void Add<T>(this RadioCollection<T> c, System.Windows.Forms.RadioButton button, T value) => c.add(button, value);
	}
}
