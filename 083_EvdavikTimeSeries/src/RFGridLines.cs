/*
 * Fans grid events out to parameter row controls spread over one or more DataGridViews. Add
 * records a control, hooks painting, validation and formatting on its grid the first time that
 * grid is seen, and then lets the control build its row. Each handler looks up the control whose
 * grid and row match the event and forwards the event to it. SetParamSet and SetSimResult pass
 * data to every recorded control.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System;
// using Evdavik.Summary;
using Evdavik.FlowLayoutDoc;

namespace Evdavik.TimeSeries
{
    using static Risikofaktor;

    public class RFGridLines
    {
        protected List<RFParamControl> m_controls;
        /// <summary>
        /// Guards against hooking the same grid twice, which would run each handler twice per
        /// event.
        /// </summary>
        protected HashSet<DataGridView> m_views;

        public RFGridLines()
        {
            m_controls = new List<RFParamControl>();
            m_views = new HashSet<DataGridView>();
        }

        public IEnumerable<RFParamControl> Controls => m_controls;

        /// <summary>
        /// Grids stay hooked after Clear; their events then find no control and are ignored.
        /// </summary>
        public void Clear()
        {
            m_controls.Clear();
        }

        public void SetParamSet(RFParameterSet paramset)
        {
            foreach (var item in m_controls)
            {
                item.SetParamSet(paramset);
            }
        }

        public void SetSimResult(RFTempResults se)
        {
            foreach (var item in m_controls)
            {
                item.SetSimResult(se);
            }
        }

        public void Add(DataGridView dgv, int StartYear, RFParamControl control)
        {
            m_controls.Add(control);
            if (!m_views.Contains(dgv))
            {
                m_views.Add(dgv);
                dgv.CellPainting += dgv_CellPainting;
                dgv.CellValidated += dgv_CellValidated;
                dgv.CellFormatting += dgv_CellFormatting;
            }
            control.CreateGridLine(StartYear, dgv);
        }

        private void dgv_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            // The first control matching both sender and row wins; rows no control claims are
            // skipped.
            RFParamControl c = m_controls.Where(x => x.DataGridView == sender && x.RowIndex == e.RowIndex).FirstOrDefault();
            if (c != null)
                c.Formatting(e);
        }

        private void dgv_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            RFParamControl c = m_controls.Where(x => x.DataGridView == sender && x.RowIndex == e.RowIndex).FirstOrDefault();
            if (c != null)
                c.Validated(e);
        }

        private void dgv_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            RFParamControl c = m_controls.Where(x => x.DataGridView == sender && x.RowIndex == e.RowIndex).FirstOrDefault();
            if (c != null)
                c.Painting(e);
        }
    }
}
