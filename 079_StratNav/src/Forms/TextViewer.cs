/*
 * Read-only window that shows one text in a monospaced, scrollable box; TextToView reads and
 * writes the box's text directly.
 */
using System.Drawing;
using System.Windows.Forms;

namespace teldarel.uprofil.data
{
    /// <summary>
    /// Shows a text read-only (the configuration viewer, RIKOCommands CAT_&lt;name&gt;).
    /// </summary>
    public class TextViewer : Form
    {
        /// <summary>
        /// Word wrap is off and both scroll bars are on, so long lines stay whole.
        /// </summary>
        private readonly TextBox m_text = new TextBox
        {
            Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both,
            WordWrap = false, Font = new Font(FontFamily.GenericMonospace, 9f)
        };

        public TextViewer()
        {
            Width = 800; Height = 600;
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(m_text);
        }

        public string TextToView
        {
            get => m_text.Text;
            set => m_text.Text = value;
        }
    }
}
