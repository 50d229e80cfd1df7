/*
 * A modal dialog that asks which risks to import: seven check boxes, five for relevance classes 1
 * to 5 and two for with or without losses, all ticked at start. OK and Cancel close it with the
 * matching DialogResult, and the caller then reads Flags. Flags turns the ticked boxes into one
 * ImportFilterFlags value by index and sets the boxes back from such a value.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace norlebex.Risiken.RisikoInventar
{
    /// <summary>
    /// Asks which risks of a file to import: by relevance class and by whether they carry losses.
    /// Flags holds the choice (all boxes ticked for ImportFilterFlags.All).
    /// </summary>
    public class ImportFilter : Form
    {
        /// <summary>
        /// Parallel to m_flags: box i stands for m_flags[i], so the order of the labels in the
        /// constructor must match the order of that array.
        /// </summary>
        private readonly CheckBox[] m_boxes;
        private readonly ImportFilterFlags[] m_flags =
        {
            ImportFilterFlags.Relevanz1, ImportFilterFlags.Relevanz2, ImportFilterFlags.Relevanz3, ImportFilterFlags.Relevanz4, ImportFilterFlags.Relevanz5,
            ImportFilterFlags.WithSchaden, ImportFilterFlags.WithoutSchaden
        };

        public ImportFilter()
        {
            var t = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            Text = t["Import.Filter"];
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(10) };
            string[] labels = { "Relevanz 1", "Relevanz 2", "Relevanz 3", "Relevanz 4", "Relevanz 5", t["Import.MitSchaden"], t["Import.OhneSchaden"] };
            m_boxes = labels.Select(l => new CheckBox { Text = l, AutoSize = true, Checked = true }).ToArray();
            panel.Controls.AddRange(m_boxes);
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            var cancel = new Button { Text = t["Abbrechen"], DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            buttons.Controls.AddRange(new Control[] { cancel, ok });
            Controls.Add(panel);
            Controls.Add(buttons);
            AcceptButton = ok; CancelButton = cancel;
            AutoSize = true; AutoSizeMode = AutoSizeMode.GrowAndShrink;
        }

        /// <summary>The ticked classes and loss kinds.</summary>
        public ImportFilterFlags Flags
        {
            get
            {
                var f = ImportFilterFlags.None;
                // Starts at None and ORs in the flag of each ticked box. For example, ticking only
                // "Relevanz 1" and the with-losses box gives Relevanz1 | WithSchaden.
                for (int i = 0; i < m_boxes.Length; i++) if (m_boxes[i].Checked) f |= m_flags[i];
                return f;
            }
            set
            {
                // A box ends up ticked exactly when value contains every bit of its flag
                // (Enum.HasFlag); any other box is unticked.
                for (int i = 0; i < m_boxes.Length; i++) m_boxes[i].Checked = value.HasFlag(m_flags[i]);
            }
        }
    }
}
