using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.BaseCtrl
{
	/// <summary>A line of a form that lines its parts up in the columns of a FormAlignLayout.</summary>
	public interface IFormAlign
	{
		/// <summary>Tells the layout the minimal inner width of each column the line uses.</summary>
		void GetFormAlign(FormAlignLayout pfl);
		/// <summary>Places the line's parts at the computed columns.</summary>
		void SetFormAlign(FormAlignLayout pfl);
	}

	/// <summary>
	/// Aligns the lines (IFormAlign controls) of a form in common columns: each column is as wide as the widest
	/// minimum any line asks for; columns follow each other with Padding pixels on both sides.
	/// </summary>
	public class FormAlignLayout
	{
		public class Column
		{
			internal int minimum;
			public int InnerLeft { get; internal set; }
			public int InnerWidth { get; internal set; }
			public int InnerRight => InnerLeft + InnerWidth;
			public int AbsoluteRight { get; internal set; }
			public void InnerMinimum(int width) => minimum = Math.Max(minimum, width);
			internal Graphics g;
			/// <summary>Room for a text in the default control font (076 SimpleLine passes its label).</summary>
			public void InnerMinimum(string text) => InnerMinimum((int)Math.Ceiling(g.MeasureString(text ?? string.Empty, Control.DefaultFont).Width) + 1);
		}

		public readonly Graphics g;
		public int Padding = 3;
		readonly List<Column> m_columns = new List<Column>();

		public FormAlignLayout(Graphics g) { this.g = g; }

		/// <summary>Column i (columns up to i are created when first used).</summary>
		public Column this[int i]
		{
			get
			{
				while (m_columns.Count <= i) m_columns.Add(new Column { g = g });
				return m_columns[i];
			}
		}
		public Column LastColumn => this[Math.Max(0, m_columns.Count - 1)];

		/// <summary>Collects the minimums of all IFormAlign controls in root, computes the columns and places the controls.</summary>
		public void FormAlign(Control root)
		{
			var lines = new List<IFormAlign>();
			Collect(root, lines);
			foreach (IFormAlign l in lines) l.GetFormAlign(this);
			int left = 0;
			foreach (Column c in m_columns)
			{
				c.InnerLeft = left + Padding;
				c.InnerWidth = c.minimum;
				c.AbsoluteRight = c.InnerRight + Padding;
				left = c.AbsoluteRight;
			}
			foreach (IFormAlign l in lines) l.SetFormAlign(this);
			// the boxes the lines stand in take their final size (Input stacks its boxes by it)
			foreach (var b in lines.OfType<Control>().Select(l => l.Parent).OfType<GenericJABox>().Distinct()) b.FitLines();
		}
		static void Collect(Control c, List<IFormAlign> lines)
		{
			if (c is IFormAlign fa) lines.Add(fa);
			// a box set to the columns' width (039 PlanReferenceControl) keeps its designer's controls in view
			if (c is GroupBox) c.MinimumSize = new Size(c.Controls.Cast<Control>().Select(x => x.Right).DefaultIfEmpty(0).Max(), 0);
			foreach (Control child in c.Controls) Collect(child, lines);
		}
	}

	/// <summary>A box of lines stacked from top to bottom (e.g. one line per year or instrument), with separator titles and its own (Text) above them; it grows with its lines.</summary>
	public class GenericJABox : Panel
	{
		int m_bottom;

		/// <summary>Names of lines not to be shown (null: all).</summary>
		public string[] HiddenLines { get; set; }

		public void AddLine(Control line, int height)
		{
			if (HiddenLines != null && Array.IndexOf(HiddenLines, line.Name) >= 0) return;
			if (Controls.Count == 0 && !string.IsNullOrEmpty(Text)) { var title = Separator(Text); Place(title, title.Height + 2); } // the box's title above its first line
			Place(line, height);
		}

		public void AddSeparator(string text)
		{
			var l = Separator(text);
			AddLine(l, l.Height + 2);
		}

		Label Separator(string text)
		{
			var l = new Label { Text = text, AutoSize = false, Width = Math.Max(100, ClientSize.Width), Font = new Font(Font, FontStyle.Bold) };
			l.Height = l.PreferredHeight + 4;
			return l;
		}

		void Place(Control line, int height)
		{
			line.Location = new Point(0, m_bottom);
			Controls.Add(line);
			m_bottom += height;
			Height = m_bottom;
		}

		/// <summary>Widens the box to its widest line.</summary>
		public void FitLines() => Width = Math.Max(Width, Controls.Cast<Control>().Select(c => c.Right).DefaultIfEmpty(0).Max());

		public void Clear()
		{
			Controls.Clear();
			m_bottom = 0;
		}

		/// <summary>The line named name (lines are named by their member), null if none.</summary>
		public Control FindControl(string name) => Controls[name];
	}
}
