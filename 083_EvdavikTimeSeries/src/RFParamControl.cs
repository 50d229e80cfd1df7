/*
 * Base for the objects that tie one parameter to one row of a DataGridView. CreateGridLine adds
 * the row and records the grid, the row index and the first displayed year, which subclasses later
 * use in their overrides for loading values, formatting, validating edits and showing simulation
 * results. Painting draws the row header itself from the parameter's label document.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using System.Drawing;

using Evdavik.FlowLayoutDoc;
using Evdavik.Algebra;
using Evdavik.Destiny;

namespace Evdavik.TimeSeries
{
    public abstract class RFParamControl
    {
        protected internal DataGridView DataGridView { get; private set; }

        protected RFParameterSet m_paramset;
        protected RFParameter m_param;

        /// <summary>
        /// Stays -1 until CreateGridLine has added the row.
        /// </summary>
        protected internal int RowIndex { get; private set; }

        /// <summary>
        /// Copied into the row's default style when CreateGridLine runs, so it must be set before
        /// that call. Later changes reach only the subclasses' own ToString calls.
        /// </summary>
        public string FormatString;  // allgemeines String Format

        protected int ViewStartYear { get; private set; }

        protected RFParamControl(RFParameter param)
        {
            RowIndex = -1;
            if (param == null)
                throw new ArgumentNullException("RFParameter");
            m_param = param;
        }
     
        public RFParameter Parameter
        {
            get
            {
                return m_param;
            }
        }      

        public void CreateGridLine(int ViewStartYear, DataGridView dgv)
        {            
            DataGridView = dgv;
            this.ViewStartYear = ViewStartYear;
            // Rows.Add(1) returns the index of the newly added row, and all later cell access uses
            // this index.
            RowIndex = dgv.Rows.Add(1);  // füge eine neue Zeile hinzu
            DataGridView.Rows[RowIndex].DefaultCellStyle.Format = this.FormatString;


            DataGridView.Rows[RowIndex].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
        }
     

        public abstract void SetSimResult(Risikofaktor.RFTempResults se);

        // aktuelle Werte des ParameterSets in Datagrid einfügen
        public virtual void SetParamSet(RFParameterSet paramset)
        {
            // The base only stores the set. Subclasses call this and then fill in their cells.
            this.m_paramset = paramset;
        }

        // nach dem Validieren des eingebenen Datagrid-Wertes
        public virtual void Validated(DataGridViewCellEventArgs e) 
        {}

        // Formatierung nach dem Eingeben eines Datagrid Wertes
        public virtual void Formatting(DataGridViewCellFormattingEventArgs e) 
        {}

        // Div. Spezialformatierungen, bzw. Überschrift und Farbenblock
        public virtual void Painting(DataGridViewCellPaintingEventArgs e)
        {
            // Column index -1 is the row header cell.
            if (e.ColumnIndex == -1)
            {

                // load and layout label document
                m_param.labeldoc.Layout(new FlowLayout(e.Graphics, 0f, false));

                e.Graphics.FillRectangle(System.Drawing.Brushes.LightGray, e.CellBounds);
                e.Graphics.DrawLine(System.Drawing.Pens.DarkGray, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1);
                e.Graphics.DrawLine(System.Drawing.Pens.DarkGray, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1);
                // The transform is saved and later restored. Without that, the 1-pixel offset used
                // to draw the label would shift everything painted afterwards.
                System.Drawing.Drawing2D.Matrix oldMatrix = e.Graphics.Transform;
                e.Graphics.TranslateTransform(e.CellBounds.Left + 1, e.CellBounds.Top + 1);

                m_param.labeldoc.Draw(e.Graphics);
                e.Graphics.Transform = oldMatrix;
                // Marking the event handled stops the grid from painting its default header over
                // this one.
                e.Handled = true;
            }
        }  

    }
}
