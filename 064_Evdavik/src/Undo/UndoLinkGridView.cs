/*
 * Records grid cell edits as undo entries that have already been applied. When an edit begins, the
 * handler notes the cell and reads the bound property's value through the BindingSource's property
 * descriptors. When the same cell ends its edit, the value is read again. If it differs and an
 * UndoStack is set, an "Edit" record holding a ValueCommand with the old and new values is pushed.
 * The change is already in the data, so AddExecutedCommand is used and the command is not run
 * again.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using System.Diagnostics;

namespace Evdavik.Undo
{
    /// <summary>
    /// Provides an easy mechanism for linking a DataGridView to a BingingSource
    /// to support undo commands
    /// </summary>
    public class UndoLinkGridView
    {
        protected DataGridView      m_dgv;
        protected Point             m_editcell;
        protected bool              m_editing;
        protected object            m_oldvalue;
        protected BindingSource     m_bs;


        public UndoLinkGridView(DataGridView dgv, BindingSource bs)
        {
            m_dgv = dgv;
            m_bs = bs;

            // We can simplify programming by relying on a bindingsource
            m_dgv.DataSource = m_bs;

            m_dgv.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.DGV_CellBeginEdit);
            m_dgv.CellEndEdit += new DataGridViewCellEventHandler(this.DGV_CellEndEdit);
        }

        CommandStack m_UndoStack;

        public CommandStack UndoStack { 
            get { return m_UndoStack; } 
            set { m_UndoStack = value;} 
        }

        private void DGV_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // find record being edited
            m_editcell.X = e.ColumnIndex;
            m_editcell.Y = e.RowIndex;
            
            // With Non formatted fields Dataprop = columnname
            PropertyDescriptor pd = m_bs.GetItemProperties(null).Find(m_dgv.Columns[e.ColumnIndex].DataPropertyName, true);
            
            if (pd != null)
            {
                // The grid row index is used as the BindingSource position, so this assumes grid
                // rows follow the source's order.
                m_oldvalue = pd.GetValue(m_bs[m_dgv.Rows[e.RowIndex].Index]);
                m_editing = true;
            }
            
            // When no descriptor matches, m_editing stays unset and the matching end-of-edit
            // records nothing.
            Trace.WriteIf(pd == null, string.Format("DataGridView {0} Column {1} Cannot Map Propertname\"{2}\""
                , m_dgv.Name, m_dgv.Columns[e.ColumnIndex].Name, m_dgv.Columns[e.ColumnIndex].Name));
        }

        private void DGV_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Only an end event for the cell whose edit was captured may produce a record.
            if (m_editing && m_editcell.X == e.ColumnIndex && m_editcell.Y == e.RowIndex)
            {
                
                // With Non formatted fields Dataprop = columnname
                PropertyDescriptor pd = m_bs.GetItemProperties(null).Find(m_dgv.Columns[e.ColumnIndex].DataPropertyName, true);

                if (pd != null && m_UndoStack != null)
                {
                    int ndx = m_dgv.Rows[e.RowIndex].Index;
                    object newvalue = pd.GetValue(m_bs[ndx]);
                    // object.Equals handles nulls and boxed values: null to null, or 5 to 5,
                    // records nothing.
                    if (!object.Equals(m_oldvalue, newvalue))
                        m_UndoStack.AddExecutedCommand("Edit", new ValueCommand<object>(m_bs[ndx], pd.Name, m_oldvalue, newvalue));
                }
                Trace.WriteIf(pd == null, string.Format("DataGridView {0} Column {1} Cannot Map Propertname\"{2}\"", m_dgv.Name, m_dgv.Columns[e.ColumnIndex].Name, m_dgv.Columns[e.ColumnIndex].Name));
            }
            
            // Always reset, so an end event without a captured begin records nothing.
            m_editing = false;
        }

    }
}
