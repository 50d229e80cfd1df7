/*
 * Superscript and subscript fonts both keep the family and style and are 80 percent of the given
 * point size.
 */
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class FontScaler : IFontScaler
    {
        public System.Drawing.Font SuperScript(Font fm)
        {
            return new Font(fm.FontFamily, fm.SizeInPoints * 0.8f, fm.Style);
        }

        public System.Drawing.Font SubScript(Font fm)
        {
            return new Font(fm.FontFamily, fm.SizeInPoints * 0.8f, fm.Style);
        }
    }
}
