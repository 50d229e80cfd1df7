/*
 * Declares the layout model's contracts: a parser that turns text into a FlowLayoutDocument, an
 * element that is laid out, moved, drawn and aligned and lists its children, and font scaling for
 * superscripts and subscripts.
 */
using System.Collections.Generic;
using System.Collections;

using System.Drawing;
using System.Xml.Serialization;

namespace Evdavik.FlowLayoutDoc {
	public interface IFlowParser {
		FlowLayoutDocument Parse(string text);
	}

	public interface IFlowElement {
		PointF Location { get; }
		SizeF Size { get; }
		void MoveTo(PointF location);
		CellFormat Format { get; set; }
		void Layout(FlowLayout l);
		void Draw(System.Drawing.Graphics g);
		LineAlignment PreferedAlignment { get; }
		void GetAlignment(AlignArg align);
		string ToolTip { get; set; }
    string Name { get; set; }
    IEnumerable<IFlowElement> ChildElements();
	}

	public delegate Font FontScalerFunc(Font fm);

	public interface IFontScaler {
		Font SuperScript(Font fm);
		Font SubScript(Font fm);
	}
} // Evdavik.FlowLayoutDoc
