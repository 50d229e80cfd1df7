/*
 * Border weight codes passed to COM as integers and matched by type equivalence.
 */
using System.Runtime.InteropServices;
namespace Excel
{
	[TypeIdentifier("00020813-0000-0000-c000-000000000046", "Excel.XlBorderWeight")]
	public enum XlBorderWeight
	{
		xlHairline = 1,
		xlMedium = -4138,
		xlThick = 4,
		xlThin = 2,
	}
}
