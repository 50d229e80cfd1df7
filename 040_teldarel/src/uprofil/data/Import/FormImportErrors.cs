/*
 * Lists import errors (row, position, message) in a details list view and closes through buttons
 * whose DialogResult ends the modal dialog. Call SetErrors before showing it: Yes means import
 * anyway, No cancels.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace teldarel.uprofil.data.Import
{
    /// <summary>
    /// Lists the errors of an Excel import (sheet row, position, message) and asks whether to
    /// import anyway: Yes goes on, No cancels.
    /// </summary>
    public class FormImportErrors : Form
    {
        readonly ListView m_list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };

        public FormImportErrors()
        {
            Text = "Excel-Import";
            Width = 560; Height = 360;
            StartPosition = FormStartPosition.CenterParent;
            m_list.Columns.Add("Zeile", 60);
            m_list.Columns.Add("Position", 160);
            m_list.Columns.Add("Fehler", 300);
            // The panel flows right to left, so the first button added (Abbrechen) sits at the far
            // right.
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            var no = new Button { Text = "Abbrechen", DialogResult = DialogResult.No };
            var yes = new Button { Text = "Trotzdem importieren", DialogResult = DialogResult.Yes, AutoSize = true };
            buttons.Controls.Add(no);
            buttons.Controls.Add(yes);
            // The list is added before the bottom-docked panel so the panel takes its strip first
            // and the list fills what remains.
            Controls.Add(m_list);
            Controls.Add(buttons);
            // Enter imports anyway; Escape cancels with No.
            AcceptButton = yes;
            CancelButton = no;
        }

        public void SetErrors(IEnumerable<ImportJahresabschluss2.ImportError> errors)
        {
            // Clearing first makes repeated calls replace the rows rather than append; null Member
            // or Message shows as an empty cell.
            m_list.Items.Clear();
            foreach (var e in errors)
                m_list.Items.Add(new ListViewItem(new[] { e.Line.ToString(), e.Member ?? "", e.Message ?? "" }));
        }

        /// <summary>Rows shown (for checks).</summary>
        public int ErrorCount => m_list.Items.Count;
    }
}
