/*
 * Describes a cell editor: the edited cell, the typed activation character, the value and its
 * control.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Elements.Table
{
	public interface ITableEdit
	{
		Point EditedCell { get; set; }
		char ActivatedByTyping { get; set; }
		object CellValue { get; set; }
		Control Control { get; }
	}
}
