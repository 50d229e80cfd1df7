/*
 * Visibility states; the _ONLY values add 4096 to HORIZONTAL or VERTICAL.
 */
namespace Evdavik.Elements.Table
{
	internal enum vState{FULL=0,INVISIBLE=1,HORIZONTAL=2,VERTICAL=4,HORIZONTAL_ONLY=4098,VERTICAL_ONLY=4100}
	
}
