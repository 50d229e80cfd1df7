/*
 * Shows a report inside a RenderedForm that is built lazily: the Form getter creates the form and,
 * while m_created is false, asks the subclass's GetReport for a report and hands it to the form.
 * Changing the document clears m_created, so the next Form access or ToForm rebuilds the report.
 * ToForm also rebuilds when the report sets AlwaysRecreate. Copy and table queries read the form's
 * current selection through Form, so they may trigger that first build.
 */
using System;
using System.Text;
using System.Windows.Forms;
using Evdavik.Render;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace Evdavik.Nodes
{
    public abstract class PrintableRenderedNode : PrintableNode, IRendering
    {
        #region IRendering-Member

        internal RenderedForm m_form;
        private bool __created;
        private Report m_Report;

        public RenderedForm Form
        {
            get
            {
                // The form must exist before CreateFormReport runs, because that method writes
                // into m_form directly rather than through this getter.
                if (m_form == null)
                    m_form = new RenderedForm();
                if (!m_created)
                    CreateFormReport();
                return m_form;
            }
        }
        public override float zoom
        {
            get
            {
                return Form.zoom;
            }
            set
            {
                Form.zoom = value;
            }
        }

        protected bool m_created
        {
            get { return __created; }
            set { __created = value; }
        }
        #endregion

        protected PrintableRenderedNode(string text, int image, Evdavik.Documents.IDocument doc)
            : base(text, image, doc)
        {
            m_created = false;
        }

        protected PrintableRenderedNode()
        {
            m_created = false;
        }

        public override Control control()
        {
            return Form;
        }

        public override bool Copyable()
        {
            return true;
        }

        public abstract void SetData(Paragraph r);

        protected virtual void CreateFormReport()
        {
            // Unhooks the previous report's Refresh handler so that the old report no longer calls
            // back into this node after a rebuild.
            if (m_Report != null)
                m_Report.Refresh -= new Report.RefreshEventHandler(OnReportRefresh);
            var args = new ParagraphCreationArguments(false, this.Document);
            m_Report = GetReport(args);
            m_Report.Refresh += new Report.RefreshEventHandler(OnReportRefresh);
            m_Report.SetDocument(m_document);
            m_form.SetReport(m_Report);
            // Set only after SetReport succeeds; if GetReport throws, m_created stays false and
            // the next access tries again.
            m_created = true;
        }

        public override DataObject GetCopyDataObject()
        {
            // When every selected item is a copyable table, Html, tab-separated text and a bitmap
            // of the selection are offered together; otherwise only a bitmap is returned, of the
            // whole form when nothing is selected.
            if (HtmlCopyableSelected())
            {
                var html = new StringBuilder();
                var txt = new StringBuilder();
                for (int i = 0; i < this.Form.Selection.Length; i++)
                {
                    html.Append(this.Form.Selection[i].HtmlCopyString());
                    txt.Append(this.Form.Selection[i].TextCopyString('\t'));
                }

                if (html.Length > 0)
                {
                    var dataObject = new DataObject();
                    dataObject.SetData(DataFormats.Html, BaseCtrl.HtmlFormat.HTMLClipboardText(html.ToString(), "<HTML><BODY>", "</BODY></HTML>"));
                    dataObject.SetData(DataFormats.Text, txt.ToString());
                    dataObject.SetData(DataFormats.Bitmap, this.Form.PaintSelectionToImage());
                    return dataObject;
                }
            }
            if (this.Form.Selection.Length == 0)
                return new DataObject(DataFormats.Bitmap, this.Form.PaintToImage());
            return new DataObject(DataFormats.Bitmap, this.Form.PaintSelectionToImage());
        }

        public override object GetSelectedTable()
        {
            return ((TableRenderInfo)this.Form.Selection[0]).GetTable();
        }

        public override TableRenderInfo[] GetTables()
        {
            return this.Form.GetTables();
        }

        public virtual bool HtmlCopyableSelected()
        {
            return IsTableSelected();
        }

        public override bool IsTableSelected()
        {
            var sel = this.Form.Selection;
            if (sel.Length > 0)
                return sel.All(x => { if (x is TableRenderInfo tx) return !tx.DisableCopy(); return false; });
            return false;
        }

        protected void OnReportRefresh(Report sender)
        {
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            m_created = false;
        }

        public override void ToForm()
        {
            // While the report is built and rendered, console output goes to collector through a
            // temporary service stack; PushToInner forwards the collected output only after a run
            // that did not throw.
            var collector = new CollectPromptConsole(Services._CentralServices.Console(Central.Instance));
            var stack = new Basics.ServiceStack<IConsole>(Central.Instance, Sole.Console, collector);
            try
            {
                if (!m_created || Form.Report.AlwaysRecreate)
                    this.CreateFormReport();
                base.ToForm();
                Form.render();
            }
            finally { stack.Restore(); } // a report that throws leaves the program's console in place
            collector.PushToInner();
        }

        public override bool Zoomable()
        {
            return true;
        }
    }
}
