/*
 * Shows a parameter whose value is a Cabinet object in the first cell of its grid row; edits are
 * only type-checked and never written back, and simulation results are ignored.
 */
using System;
using System.Windows.Forms;
using Evdavik.Destiny;


namespace Evdavik.TimeSeries
{
    public class CabinetValue : RFParamControl
    {
        public CabinetValue(RFParameter param) :base(param)

        {
        }

        public override void SetParamSet(RFParameterSet paramset)
        {
            base.SetParamSet(paramset);
            // RowIndex stays -1 until CreateGridLine has run, so that call must come first.
            DataGridView.Rows[RowIndex].Cells[0].Value = paramset[m_param.name, ParamType.Cabinet];
        }

        public override void Validated(DataGridViewCellEventArgs e)
        {
            // A non-Cabinet value aborts with an exception. A valid one is accepted but not stored
            // in the parameter set.
            if (!(DataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Value is Evdavik.Distribution.Cabinet))
                throw new InvalidProgramException();
        }

        public override void SetSimResult(Risikofaktor.RFTempResults se)
        {
            // CabinetValue specific implementation wird nicht unterstützt
        }
    }
}
