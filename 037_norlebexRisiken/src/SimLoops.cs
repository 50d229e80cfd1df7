/*
 * A user control that shows how many simulation runs to compute, derived from two sources: the
 * smallest rest of the niveau content and a recommended sample size for the risk inventory.
 * Setting NiveauContent computes q, setting Risikoinventar computes r, and each setter then
 * refreshes the total, which shows the largest of 10,000, q and r. Label texts are reloaded from
 * the translator on each culture change.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;

namespace norlebex.Risiken
{
    public partial class SimLoops : UserControl, Evdavik.ICultureChanged
    {
        #region life cycle
        public SimLoops(Evdavik.Documents.IFormOptions form)
        {
            InitializeComponent();

            Evdavik.Basics.ResourceCulture.Handle(this);
        }

        void Evdavik.ICultureChanged.OnCultureChanged()
        {

            Evdavik.ILocalizeString LC = Evdavik.Central.Instance.Translator();

            LMinLoops.Text = LC["Loops.MinLoops"];
            LRarestRisk.Text = LC["Loops.RarestRisk"];
            LQuantil.Text = LC["Loops.Quantil"];
            LRandentfernt.Text = LC["Loops.QRand"];
            LRandMessage.Text = LC["Loops.Rand"];
            LStatistic.Text = LC["Loops.Statistic"];
            LRecommendation.Text = LC["Loops.Recommendation"];
            LComment.Text = LC["Loops.Comment"];
            this.Text = Evdavik.Central.Instance.Translator()["Loops.Page"];
        }

        #endregion
        public void PrepareActivation(Evdavik.Documents.IFormOptions Form, Evdavik.Documents.IDocument Document)
        {
            Risikoinventar = Document.Risikoinventar();

            // The Risikoinventar setter has already refreshed its own labels; the niveau part is
            // refreshed only once NiveauContent has been set.
            if (m_nm != null)
            {
                UpdateNiveaus();
            }
        }

        protected Evdavik.Framework.Simulation.INiveausRequested m_nm;
        protected long q;
        protected long r;

        protected void UpdateNiveaus()
        {
           var NC = m_nm as Evdavik.Sim.NiveauContent;
           if (NC != null)
           {
               double random = NC.SmallestRest;
               LQRand.Text = string.Format("{0:0.##%}", random);
               // q is sized so that about 1000 values lie beyond the smallest rest, e.g. a rest of
               // 0.02 gives 1000 / 0.02 = 50,000 loops; without a NiveauContent, q keeps its
               // previous value.
               q = (long)Math.Round(1000 / random, 0);
           }
           LQResult.Text = string.Format(Evdavik.Central.Instance.Translator()["Loops.MinLoops1"], q);
            UpdateTotal();
        }

     

        protected void UpdateTotal()
        {

            // The 10,000 floor applies when both q and r are smaller, e.g. q = 4,000 and r = 0
            // show 10,000.
            LTotal.Text = Math.Max(10000, Math.Max(q, r)).ToString("#,##0");
        }



        public Evdavik.Framework.Simulation.INiveausRequested NiveauContent
        {
            get { return m_nm; }
            set {
                m_nm = value;
                UpdateNiveaus();
            }
        }

        protected teldarel.data.Risikoinventar m_ri;
        public teldarel.data.Risikoinventar Risikoinventar
        {
            get { return m_ri; }
            set
            {
                m_ri = value;
                
                double DPS;
                int SizeIns;
                var res = MikroSimulationService.RecommendedSample(m_ri, out DPS, out SizeIns) ;

                LDistributionPossibility.Text = string.Format("{0:0.####%}", DPS);
                // Reset first so that a non-positive recommendation no longer raises the total.
                r = 0;
                if (res > 0)
                {
                    LRResult.Text = string.Format(Evdavik.Central.Instance.Translator()["Loops.MinLoops2"],res,SizeIns);
                    r =  res;
                }
                else
                {
                    LRResult.Text = string.Empty;
                }
                UpdateTotal();
            }
        }

       
    }
}
