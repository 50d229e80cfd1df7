using System;
using System.Collections.Generic;

namespace Evdavik.Elements.Table
{
	/// <summary>
	/// The columns (or rows: there width is the height) of a table matrix; positions are sums of the widths.
	/// </summary>
	public class ColumnCollection : List<Column>
	{
		public event CountChangedHandler CountChanged;

		/// <summary>Setting the count appends default columns or drops the last ones.</summary>
		public new int Count
		{
			get => base.Count;
			set
			{
				if (value == base.Count) return;
				if (value < base.Count) RemoveRange(value, base.Count - value);
				else while (base.Count < value) base.Add(new Column());
				CountChanged?.Invoke();
			}
		}
		public new void Add(Column c)
		{
			base.Add(c);
			CountChanged?.Invoke();
		}
		public void Add(string name) => Add(new Column(name, 20, System.Drawing.StringAlignment.Near));

		public Column last => base.Count == 0 ? null : this[base.Count - 1];
		public float TotalWidth { get { float w = 0; foreach (Column c in this) w += c.width; return w; } }

		/// <summary>Left edge of the item.</summary>
		public float ItemLeft(int item)
		{
			float left = 0;
			for (int i = 0; i < item && i < base.Count; i++) left += this[i].width;
			return left;
		}
		/// <summary>Width of count items from start on.</summary>
		public float GetSpanWidth(int start, int count)
		{
			float w = 0;
			for (int i = Math.Max(0, start); i < start + count && i < base.Count; i++) w += this[i].width;
			return w;
		}
		/// <summary>The item covering position pos, or -1 outside the items.</summary>
		public int ItemFromPos(float pos) => ItemFromPos(pos, out float _);
		public int ItemFromPos(float pos, out float offset)
		{
			offset = 0;
			if (pos < 0) return -1;
			float left = 0;
			for (int i = 0; i < base.Count; i++)
			{
				if (pos < left + this[i].width) { offset = pos - left; return i; }
				left += this[i].width;
			}
			return -1;
		}
	}
}
