/*
 * Lists the properties a table cell can carry, numbered from one upward.
 */
namespace Evdavik.Elements.Table
{
	public enum CellProp {FontName=1,FontSize,Bold,Italic,Underline,Align,TextColor,brush,leftframe,topframe,rightframe,bottomframe,leftpadding,toppadding,rightpadding,bottompadding,width,height,value,formatstring,ReadOnly,WordWrap}
}
