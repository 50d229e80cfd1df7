/*
 * Template kind codes; TypeIdentifier matches this enum to its library type by name.
 */
using System.Runtime.InteropServices;

namespace Excel
{
	[TypeIdentifier("00020813-0000-0000-c000-000000000046", "Excel.XlWBATemplate")]
	public enum XlWBATemplate
	{
		xlWBATChart = -4109,
		xlWBATExcel4IntlMacroSheet = 4,
		xlWBATExcel4MacroSheet = 3,
		xlWBATWorksheet = -4167,
	}
}
