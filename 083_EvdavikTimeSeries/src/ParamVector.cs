/*
 * Shows one parameter as a row of yearly values, where column c stands for year ViewStartYear + c.
 * SetParamSet fills the row from the parameter set. Formatting colours each cell by its year: gray
 * before StartPeriod, white if editable, beige if not. Validated parses edited text back into the
 * set. SetSimResult fills simulation means into the cells the user cannot edit. CreateGridLine
 * must run first, because every method here uses DataGridView, RowIndex and ViewStartYear.
 */
using System;
using System.Windows.Forms;
using Evdavik.Destiny;
using Evdavik.DropZone;
using System.Drawing;

namespace Evdavik.TimeSeries
{
    public class ParamVector : RFParamControl
    {
        private Risikofaktor m_faktor;
    

        public ParamVector(RFParameter param, Risikofaktor faktor) 
            : base(param)
        {
            m_faktor = faktor;
        }

        // aktuelle Werte des ParameterSets in Datagrid einfügen
        public override void SetParamSet(RFParameterSet paramset)
        {
            this.m_paramset = paramset;

            if (this.m_paramset != null)
            {
                // set parameter value in grid view      
                int pos = 0;
                // One pass per grid column. For example, with ViewStartYear 3 and four columns,
                // the years read are 3 to 6.
                for (int yr = ViewStartYear; pos < DataGridView.Columns.Count; yr++, pos++)
                {
                    // Cells for years before StartPeriod are left as they were.
                    if (m_param.StartPeriod <= yr)
                        DataGridView.Rows[RowIndex].Cells[pos].Value = (double)paramset[m_param.name, yr, ParamType.Double];
                }
            }
        }

        public override void Formatting(DataGridViewCellFormattingEventArgs e)
        {
            int yearoffset = e.ColumnIndex + ViewStartYear;

            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;

            // For example, with ViewStartYear 3, column 1 is year 4. If StartPeriod is 5, that
            // cell turns gray.
            if (m_param.StartPeriod > yearoffset)
            {
                e.CellStyle.BackColor = System.Drawing.Color.LightGray;
            }
            else
            {

                if (m_param.Editable(yearoffset))
                {

                    e.CellStyle.BackColor = System.Drawing.Color.White;
                    // An editable cell is expected to hold a value, so null is treated as an error
                    // rather than shown as blank.
                    if (e.Value == null)
                        throw new InvalidOperationException();

                    if (e.Value is double)
                        e.Value = ((double)e.Value).ToString(this.FormatString);
                    else
                        e.Value = e.Value.ToString();

                }
                else
                {
                    // Read-only is set as a side effect of formatting, so a cell is locked only
                    // once the grid has formatted it.
                    DataGridView.Rows[RowIndex].Cells[e.ColumnIndex].ReadOnly = true;
                    e.CellStyle.BackColor = System.Drawing.Color.Beige;
                }
            }

            // Anything not turned into text here, such as null in a gray cell or a non-string in a
            // beige cell, is shown blank. Beige cells keep the strings written by SetSimResult.
            if (!(e.Value is string))
                e.Value = string.Empty;
     
            // This stops the grid from applying its own formatting, including the row's
            // DefaultCellStyle.Format, on top of this result.
            e.FormattingApplied = true;
                        
        }

        public override void Validated(DataGridViewCellEventArgs e)
        {
            int yearoffset = e.ColumnIndex + ViewStartYear;

            if (m_param.StartPeriod <= yearoffset && m_param.Editable(yearoffset))
            {
                double v;
                // Text that does not parse as a double is ignored, and the stored value stays
                // unchanged.
                if (double.TryParse((string)DataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].EditedFormattedValue, out v))
                {
                    m_paramset[m_param.name, e.ColumnIndex + ViewStartYear, ParamType.Double] = v;
                }
            }
        }

        public override void SetSimResult(Risikofaktor.RFTempResults se)
        {
            Sim.Result res;
            // The row is updated only if a result exists for this parameter in year 0.
            if (se[this.m_param.name, 0] != null)
            {
                for (int jahr = 0; jahr < FormRFProcess.T; jahr++)
                {

                    res = se[this.m_param.name, jahr];

                    // Result years map to columns as jahr - ViewStartYear, so with ViewStartYear
                    // 3, year 5 lands in column 2. Only non-editable years are written, so user
                    // input is never overwritten.
                    if (res != null && jahr - ViewStartYear < DataGridView.Columns.Count && (m_param.Editable(jahr) == false))                  
                            DataGridView.Rows[RowIndex].Cells[jahr - ViewStartYear].Value = ((DropZone.Summary)res).mw.ToString(FormatString);
 
                }
            }
        }
    }  
}
