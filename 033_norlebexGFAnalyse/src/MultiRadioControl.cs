/*
 * Builds a grid of radio buttons with one row per entry in Options and one 20-pixel column per
 * entry in Items, each row held in a RadioCollection<int> whose values are the column indexes.
 * Items must be assigned before Options. Once both are set, Initialize measures each item's
 * wrapped text to find where the button rows start, creates or reuses the rows, and sizes the
 * control to that text height plus 20 pixels per row. After the first build, every resize runs
 * Initialize again. get_check and set_check read and write the chosen column of one row.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Microsoft.VisualBasic.CompilerServices;

namespace norlebex.GFAnalyse
{
	public class MultiRadioControl : System.Windows.Forms.UserControl
	{
		private string[] _options;
		private string[] _items;
		private Color[] colors;
		/// <summary>
		/// One RadioCollection per option row, indexed like Options; it is rebuilt whenever the
		/// number of options changes.
		/// </summary>
		private RadioCollection<int>[] radios;
		private readonly RadioButton[,] rbuttons;
		private const int columnwidth = 20;
		private const int lineheight = 20;
		private Point ButtonTopLeft;
		/// <summary>
		/// Set once rows exist; OnResize reads it, so resizing the control before Items and Options
		/// are both set does not throw.
		/// </summary>
		private bool initialized;
		private static readonly Size buttonsize;
		private System.ComponentModel.IContainer components;
		static MultiRadioControl()
		{
			buttonsize = new Size(20, 20);
		}

		public MultiRadioControl()
		{
			this.colors = new Color[10];
			this.initialized = false;
			this.InitializeComponent();
		}

		/// <summary>
		/// Returns the selected column of row index, or -1 when that row's check is null; an
		/// out-of-range index throws from the array.
		/// </summary>
		public int get_check(int index)
		{
			object Value = this.radios[index].check;
			if (Value == null)
			{
				return -1;
			}
			return Conversions.ToInteger(Value);
		}

		/// <summary>
		/// Negative values are clamped to 0, so passing -1 selects the first column instead of
		/// clearing the row.
		/// </summary>
		public void set_check(int index, int Value)
		{
			if (Value >= 0)
			{
				this.radios[index].check = Value;
			}
			else
			{
				this.radios[index].check = 0;
			}
		}

		public string[] Items
		{
			get
			{
				return this._items;
			}
			// Throws once Options is set, which forces the order Items then Options; only the
			// Options setter starts the build.
			set
			{
				if (this._options != null)
				{
					throw new InvalidOperationException("Items should be set once only, and before Options");
				}
				this._items = value;
			}
		}

		public string this[int index]
		{
			get
			{
				return this._items[index];
			}
			// Replaces the item text without running Initialize, so the measured heights stay as
			// they were until the next resize.
			set
			{
				this._items[index] = value;
			}
		}

		public string[] Options
		{
			get
			{
				return this._options;
			}
			set
			{
				this._options = value;
				if (this._items != null & this._options != null)
				{
					this.Initialize();
				}
			}
		}

		/// <summary> 
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Vom Komponenten-Designer generierter Code

		/// <summary>
		/// Throws ArgumentNullException if either array is null and ArgumentException if either is
		/// empty. It keeps the existing rows when the option count is unchanged and otherwise
		/// rebuilds them.
		/// </summary>
		private void Initialize()
		{
			if (this.Options == null | this.Items == null)
			{
				throw new ArgumentNullException();
			}
			if (Options.Length == 0 | Items.Length == 0)
			{
				throw new ArgumentException();
			}

			this.SuspendLayout();
			if (this.radios != null && this.radios.Length == this.Options.Length)
			{
				// Example: Width 200 and 3 items give X = 200 - 3*20 = 140, the left edge of the
				// first button column.
				Point p = new Point(this.Width - this.Items.Length * columnwidth, this.Items.Length * 20);
				if (p.Equals(this.ButtonTopLeft))
				{
					this.ResumeLayout(false);
					return;
				}
				this.ButtonTopLeft = p;
				initialized = true;

				int Y = 0;
				System.Drawing.Graphics g = this.CreateGraphics();
				int i;
				int m1 = Items.Length;


				// ItemBarHeight adds each item's text height plus 7 to Y, so after this loop Y is
				// the top of the first button row.
				for (i = 0; i < m1; i++)
				{
					ItemBarHeight(g, i, ref Y);
				}
				g.Dispose();

				this.ButtonTopLeft.Y = Y;

				int m2 = Options.Length;
				for (i = 0; i < m2; i++)
				{
					this.RelocateLine(this.radios[i], new Point(this.ButtonTopLeft.X, this.ButtonTopLeft.Y + i * lineheight));
				}
				// Example: Y = 60 and 4 options give height 60 + 4*20 = 140. Assigning only a
				// different size avoids another OnResize round.
				Size s = new Size(this.Width, Y + this.Options.Length*lineheight);
				if (!s.Equals(this.Size))
				{
					this.Size = s;
				}
			}
			else
			{
				this.ButtonTopLeft = new Point(this.Width - this.Items.Length * columnwidth, this.Items.Length * 20);
				// Removes the old buttons before the new rows are added, so a rebuild does not
				// stack duplicate buttons.
				this.Controls.Clear();
				if (this.radios != null)
				{
					foreach (RadioCollection<int> rc in this.radios)
					{
						rc.Clear();
					}
				}
				this.radios = new RadioCollection<int>[this.Options.Length];
				this.initialized = true;

				int Y = 0;
				System.Drawing.Graphics g = this.CreateGraphics();
				int i;
				int m1 = Items.Length;

				for (i = 0; i < m1; i++)
				{
					ItemBarHeight(g, i, ref Y);
				}
				g.Dispose();

				this.ButtonTopLeft.Y = Y;
				int m2 = Options.Length;
				for (i = 0; i < m2; i++)
				{
					this.radios[i] = this.InitializeLine(Items.Length, new Point(this.ButtonTopLeft.X, this.ButtonTopLeft.Y + i * lineheight));
				}
				Size s = new Size(this.Width, Y + Options.Length * lineheight);
				if (!s.Equals(this.Size))
				{
					this.Size = s;
				}
			}
			this.ResumeLayout(true);
		}

		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.Name = "MultiRadioControl";
		}
		#endregion


		/// <summary>
		/// Creates number buttons of 20x20 at x = l.X + i*20 + 2; with l.X = 140 that gives 142,
		/// 162, 182. The Top|Right anchor keeps them at the right edge when the width changes, and
		/// AutoCheck false stops a click from checking a button by itself.
		/// </summary>
		public RadioCollection<int> InitializeLine(int number, Point l)
		{
			RadioCollection<int> rc = new RadioCollection<int>(number, false);
			RadioButton[] buttons = new RadioButton[number];
			int x = l.X;
			var buttonsize = MultiRadioControl.buttonsize;

			int i;
			int m = number - 1;
			for (i = 0; i <= m; i++)
			{
				buttons[i] = new RadioButton()
				{
					Size = MultiRadioControl.buttonsize,
					Location = new Point((int)(x + i * buttonsize.Width + 2), l.Y),
					BackColor = Color.Transparent,
					Anchor = (AnchorStyles)((int)(AnchorStyles.Top | AnchorStyles.Right)),
					AutoCheck = false
				};
				rc.add(buttons[i], i);
			}
			ControlCollection oControlCollection = this.Controls;
			oControlCollection.AddRange(buttons);
			return rc;
		}

		/// <summary>
		/// Fills six outline points for item index: a text block from the left edge to right, then
		/// a strip down to the control's Bottom over that item's button column. It needs points to
		/// hold at least six entries. It advances top by ceil(height+5)+2, the same amount
		/// ItemBarHeight adds.
		/// </summary>
		public void ItemBar(Graphics g, int index, ref Point[] points, ref int top)
		{
			var buttonsize = MultiRadioControl.buttonsize;
			int right = this.Width - ((index + 1) * buttonsize.Width);
			SizeF ss = g.MeasureString(Items[index], Font, right);
			ss.Height += 5;

			points[0] = new Point(0, top);
			points[1] = new Point(0, (int)(top + Math.Ceiling((double)ss.Height)));
			points[2] = new Point(right, (int)(top + Math.Ceiling((double)ss.Height)));
			points[3] = new Point(right, Bottom);
			points[4] = new Point(right + buttonsize.Width-2, Bottom);
			points[5] = new Point(right + buttonsize.Width-2, top);
			top += ((int)(Math.Ceiling((double)ss.Height)) + 2);
		}
		/// <summary>
		/// Measures the text with a wrap width of right, so long items take more lines. Example:
		/// Width 200 and index 0 give right = 180, and a 14.2-pixel height adds 15 + 7 = 22 to top.
		/// </summary>
		public void ItemBarHeight(Graphics g, int index, ref int top)
		{
			var buttonsize = MultiRadioControl.buttonsize;
			int right = this.Width - ((index + 1) * buttonsize.Width);
			SizeF ss = g.MeasureString(Items[index], Font, right);

			top += ((int)(Math.Ceiling((double)ss.Height)) + 7);
		}
		/// <summary>
		/// In design mode it supplies sample items so the designer can lay out a grid. The loop
		/// then fills all ten colour slots from keys MRC0 to MRC9.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);
			if (this.DesignMode)
			{
				this.Items = new string[] {"eins","zwei","drei"};
				this.Options = new string[] {"eins","zwei","drei"};
				this.Initialize();
			}

			int i = 0;
			do
			{
				colors[i] = BaseColors.get_Item(string.Concat("MRC", i.ToString()));
				i++;
			}
			while (i <= 9);

		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
		  base.OnPaintBackground (e);
		}

		/// <summary>
		/// Before the first build only invalidates; after it, each resize recomputes the layout.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			if (initialized)
				this.Initialize();
			this.Invalidate(false);
		}

		public void RelocateLine(RadioCollection<int> rc, Point l)
		{
		}


	}
}
