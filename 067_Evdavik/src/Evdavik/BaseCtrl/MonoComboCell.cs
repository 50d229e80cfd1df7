using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.BaseCtrl
{
	/// <summary>
	/// A combo cell that shows the DisplayMember of the item whose ValueMember is its value (nothing for a value that is no
	/// item's) and stores the ValueMember of the item picked, as .NET's combo cell does and Mono's does not (used under Mono
	/// only, by the grids of 043 and 082).
	/// </summary>
	public class MonoComboCell : DataGridViewComboBoxCell
	{
		object Item(object value, string member) => ((IEnumerable)DataSource).Cast<object>().FirstOrDefault(x => Equals(Member(x, member), value));
		static object Member(object item, string member) => TypeDescriptor.GetProperties(item)[member].GetValue(item);

		protected override object GetFormattedValue(object value, int rowIndex, ref DataGridViewCellStyle cellStyle, TypeConverter valueTypeConverter, TypeConverter formattedValueTypeConverter, DataGridViewDataErrorContexts context)
		{
			var item = Item(value, ValueMember);
			return base.GetFormattedValue(item == null ? null : Member(item, DisplayMember), rowIndex, ref cellStyle, valueTypeConverter, formattedValueTypeConverter, context);
		}

		public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
		{
			base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
			// the editor opens on the cell's item (none for a value that is no item's): Mono's selects nothing for a data source, so its
			// list stood where the last edit left it; none is set twice, as the first moves the list's position to its start, selecting its first item
			var editor = (ComboBox)DataGridView.EditingControl;
			var item = Item(GetValue(rowIndex), ValueMember);
			editor.SelectedItem = item;
			if (item == null) editor.SelectedIndex = -1;
		}

		public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle, TypeConverter formattedValueTypeConverter, TypeConverter valueTypeConverter)
		{
			// the label maps to its item's value first: Mono's own parse converts it to the type of the value the cell holds (a number's
			// label is no number)
			var item = Item(formattedValue, DisplayMember);
			return item == null ? base.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter) : Member(item, ValueMember);
		}
	}
}
