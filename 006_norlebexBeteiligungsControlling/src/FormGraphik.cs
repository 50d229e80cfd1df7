/*
 * Panel of three chart boxes whose X/Y selections are kept in the document. SetDocument must come
 * first: it stores the document, hands it to each box and then applies the saved selections.
 * GetData later writes the boxes' current selections back, and calling it before SetDocument fails
 * because m_doc is still null.
 */
using System.Windows.Forms;
using RowSet;
using Evdavik.Controls;
using Evdavik.Documents;
using Evdavik.BaseCtrl;


namespace norlebex.BeteiligungsControlling
{
    public partial class FormGraphik : BaseControl
    {

        protected ZalnoliaCtrlData m_doc;
     
        public FormGraphik()
        {
            InitializeComponent();

        }
        public void GetData()
        {
            this.m_doc.x1 = this.Box1.SelectedIndexX;
            this.m_doc.y1 = this.Box1.SelectedIndexY;
            this.m_doc.x2 = this.Box2.SelectedIndexX;
            this.m_doc.y2 = this.Box2.SelectedIndexY;
            this.m_doc.x3 = this.Box3.SelectedIndexX;
            this.m_doc.y3 = this.Box3.SelectedIndexY;
        }
        private void setdata()
        {
          this.Box1.SelectedIndexX = m_doc.x1;
          this.Box1.SelectedIndexY= m_doc.y1;
          this.Box2.SelectedIndexX = m_doc.x2;
          this.Box2.SelectedIndexY = m_doc.y2;
          this.Box3.SelectedIndexX = m_doc.x3;
          this.Box3.SelectedIndexY = m_doc.y3;
        }
        public void SetDocument(ZalnoliaCtrlData doc, IDocument idoc)
        {
            m_doc = doc;

            this.Box1.SetDoc(doc, idoc);
            this.Box2.SetDoc(doc, idoc);
            this.Box3.SetDoc(doc, idoc);
            setdata();

        }
    }
}
