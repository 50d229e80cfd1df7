using System;
using System.Windows.Forms;

namespace Evdavik.TimeSeries
{
    public class DoubleValue : RFParamControl
    {
        public DoubleValue(RFParameter param)
            : base(param)
        {
        }
    
        /// <summary>
        /// The grid row must already exist, so CreateGridLine has to be called first.
        /// </summary>
        public override void SetParamSet(RFParameterSet paramset)
        {
            base.SetParamSet(paramset);
            DataGridView.Rows[RowIndex].Cells[0].Value = (double)paramset[m_param.name, ParamType.Double];
        }

        /// <summary>
        /// A cell that holds anything other than a double is treated as a program error rather than
        /// bad input.
        /// </summary>
        public override void Validated(DataGridViewCellEventArgs e)
        {
            var cell = DataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex];
            // Mono raises CellValidated before it sets the cell's value: the edited text is read as the commit parses it.
            object v = cell.IsInEditMode ? cell.ParseFormattedValue(cell.EditedFormattedValue, cell.InheritedStyle, null, null) : cell.Value;
            if (v is double)
                m_paramset[m_param.name] = (double)v;
            else
                throw new InvalidProgramException();
        }

        public override void SetSimResult(Risikofaktor.RFTempResults se)
        {
            // auf Double specific implementation wird hier verzichtet
        }

    }
}
