/*
 * Shows a drop-down list whose items are PaintValue objects that paint themselves, and ties its
 * selection to one named entry of a style dictionary. Through IStyleControl, SetSelectedValue
 * loads the entry under PropertyName by matching it against the items, and GetSelectedValue writes
 * the selected item's value back. Items must be filled before loading, since a value with no
 * matching item throws. Each selection change raises ValueModified.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Evdavik.Basics;
using Evdavik.Styles;

namespace Evdavik.StyleEditor
{
	public partial class PaintedListBox : ComboBox, IStyleControl
	{
		public String PropertyName;

		public event EventHandler ValueModified;

		public PaintedListBox()
		{
			this.InitializeComponent();

			this.DrawMode = DrawMode.OwnerDrawFixed;
			// DropDownList stops typed text, so the selection is always one of the items or none.
			this.DropDownStyle = ComboBoxStyle.DropDownList;

		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			base.OnDrawItem(e);

			// Index is -1 when there is no item to draw, for example with an empty selection, so
			// the cast is skipped.
			if (e.Index >= 0)
			{
				var paintValue = (PaintValue)Items[e.Index];

				e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
				paintValue.Paint(e.Graphics, e.Bounds, e.Font);
			}

			if ((e.State & DrawItemState.Focus) != 0 && (e.State & DrawItemState.ComboBoxEdit) != 0)
			{
				e.DrawFocusRectangle();
			}
		}

		protected override void OnMeasureItem(MeasureItemEventArgs e)
		{
			base.OnMeasureItem(e);
		}

		protected PaintValue[] Values
		{
			get
			{
				var paintValues = new PaintValue[this.Items.Count];
				this.Items.CopyTo(paintValues, 0);
				return paintValues;
			}

			set
			{
				this.Items.Clear();
				this.Items.AddRange(value);
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual Object PaintedSelectedValue
		{
			get => (this.SelectedItem is PaintValue paintValue) ? paintValue.Value : null;
			set
			{
				for (Int32 i = 0; i < this.Items.Count; i++)
				{
					if (((PaintValue)this.Items[i]).MatchesValue(value))
					{
						this.SelectedIndex = i;
						return;
					}
				}
				// Reached when no item matches, so a value the list cannot show fails instead of
				// leaving the old selection.
				throw new NotSupportedException(String.Format("Value {0} not supported for Property {1} in {2}", value, PropertyName, this.Name));
			}
		}

		void IStyleControl.SetSelectedValue(IDictionary<String, StyleValue> content)
		{
			if (String.IsNullOrEmpty(PropertyName))
				throw new System.Data.InvalidConstraintException(String.Format("PropertyName of {0} not set", this.Name));

			if (content.TryGetValue(PropertyName, out StyleValue styleValue))
			{
				this.PaintedSelectedValue = styleValue.Value;
			}
			else
			{
				// A missing key still goes through the setter, so it throws unless some item
				// matches null.
				this.PaintedSelectedValue = null;
			}
		}

		void IStyleControl.GetSelectedValue(IDictionary<String, StyleValue> content)
		{
			if (String.IsNullOrEmpty(PropertyName))
				throw new System.Data.InvalidConstraintException(String.Format("PropertyName of {0} not set", this.Name));

			// The indexer needs the key to exist already, and the existing StyleValue is changed
			// in place.
			content[this.PropertyName].Value = this.PaintedSelectedValue;
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged(e);

			ValueModified?.Invoke(this, e);
		}
	}
}
