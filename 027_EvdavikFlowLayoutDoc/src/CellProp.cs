/*
 * Numbers the cell properties from 1 to 26: font, alignment, colour, frame, padding, margin, size,
 * value, format string, read-only and word-wrap settings.
 */
using System.Xml.Serialization;

namespace Evdavik.FlowLayoutDoc {
	public enum CellProp {
		FontName = 1,
		FontSize = 2,
		Bold = 3,
    Italic = 4,
		Underline = 5,
		Align = 6,
		TextColor = 7,
    brush = 8,
		leftframe = 9,
		topframe = 10,
		rightframe = 11,
		bottomframe = 12,
		leftpadding = 13,
		toppadding = 14,
		rightpadding = 15,
		bottompadding = 16,
		leftMargin = 17,
		topMargin = 18,
		rightMargin = 19,
		bottomMargin = 20,
		width = 21,
		height = 22,
		value = 23,
		formatstring = 24,
		ReadOnly = 25,
    WordWrap = 26,
	}
} // Evdavik.FlowLayoutDoc
