using System.Windows.Forms;

using Evdavik;
using Evdavik.Nodes;
//using Evdavik.Providers.RichText;
//using Evdavik.ControlRender;
//using Evdavik.Grid;
//using Evdavik.Form;
//using Survey;
//using Evdavik.CuRe;
using Evdavik.Basics;
//using Evdavik.Filter;
using Evdavik.BasicApp;
using Evdavik.Properties;
//using Survey.SurveyIndex;
//using Evdavik.Axis;
using Evdavik.Infrastructure;
//using Evdavik.Data;
//using Evdavik.Chart;
//using Evdavik.Chart.SingleCurve;
//using Evdavik.Grid.Providers.Streams;
using Evdavik.Render;
//using Evdavik.Resources;
//using Evdavik.Provider;
//using Evdavik.Co;
//using Evdavik.Chart.Pie;
using Evdavik.Documents;
//using Evdavik.Co.Inserter;
//using Evdavik.Chart.Histogram;
//using Evdavik.Grid.Providers;
//using Evdavik.Functions;
//using Evdavik.Infrastructure.Mutator;
//using Evdavik.Md;
//using Evdavik.Providers.Tools;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Risiken
{
    /// <summary>
    /// Tree node that shows the impact form and makes its tables printable and copyable.
    /// </summary>
    [NodeAttribute("UniversalImpact", "UniversalImpact")]
    public class UniversalImpactNode : PrintableNode, IRendering
    {
        protected FormUniversalImpact m_form;
        public override System.Windows.Forms.Control control() { return form; }
        public override bool Copyable() { return true; }
        public override Evdavik.Render.Paragraph CreateRenderInfo(bool printing)
        {
            return new Evdavik.Render.Paragraph(form.CreateRI(), this);
        }
        public override object GetSelectedTable()
        {
            // Assumes the first selected item is a table; IsTableSelected checks this.
            return ((Evdavik.Render.TableRenderInfo)form.Selection[0]).GetTable();
        }
        public virtual bool HtmlCopyableSelected()
        {
            return IsTableSelected();
        }
        public override bool IsTableSelected()
        {
            bool res = true;
            var s = form.Selection;
            foreach (var ri in s)
                res &= ri.GetType().IsSubclassOf(typeof(Evdavik.Render.TableRenderInfo));
            // An empty selection would leave res true, so it also needs at least one element.
            return res && s.Length > 0;
        }
        public void SetData(Evdavik.Render.Paragraph ri)
        {
            form.SetDataRI(ri, m_document);
        }
        public override void ToForm()
        {
            form.SetDocument(m_document);
            form.Render();
            // The document is set before rendering so the form computes from the current document.
            base.ToForm();
        }
        public virtual FormUniversalImpact form
        {
            get
            {
                // Created lazily on first access and reused after that.
                return m_form ?? (m_form = new FormUniversalImpact(m_document));
            }
        }
    }
}
