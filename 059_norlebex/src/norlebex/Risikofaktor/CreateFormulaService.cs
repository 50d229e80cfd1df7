/*
 * Draws an RFFormula's document into a hidden, fixed-size FlowLabel of 220×145 pixels and returns
 * it as a bitmap. It follows the same SetData-then-GetImage order as the chart service, and the
 * label is reused for every formula.
 */
using System.Drawing;
using System.Windows.Forms;

using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    public class CreateFormulaService
    {
        Evdavik.FlowLayoutDoc.FlowLabel m_flow;

        public CreateFormulaService()
        {
            m_flow = new Evdavik.FlowLayoutDoc.FlowLabel();
            m_flow.Size = new Size(220, 145);
            m_flow.BackColor = System.Drawing.Color.LemonChiffon;
            m_flow.Padding = new Padding(5);
        }

        public void SetData(RFFormula formula)
        {
            // The formula's document replaces the previous one, so GetImage shows only the formula
            // set most recently.
            m_flow.Document = formula.GetDocument();
        }

        public Image GetImage()
        {
            return m_flow.DrawToBitmap();
        }

        public Image GetImage(RFFormula formula)
        {
            SetData(formula);
            return GetImage();
        }
    }
}
