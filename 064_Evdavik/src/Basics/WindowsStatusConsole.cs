/*
 * Shows StatusMessage text in a tool strip label and progress in a tool strip progress bar; if
 * either is null, that part is skipped. The label is updated on the calling thread. Progress is
 * sent to the bar's thread with BeginInvoke when needed, and a negative value hides the bar.
 */
using System;
using System.Windows.Forms;
using Evdavik;

namespace Evdavik.Basics
{
  public class WindowsStatusConsole : WindowsConsole
  {
    readonly ToolStripLabel m_label;
    readonly ToolStripProgressBar m_bar;

    public WindowsStatusConsole (ToolStripLabel label, ToolStripProgressBar bar)
    {
      m_bar = bar;
      m_label = label;
    }

    public override void Status(StatusMessage message) => OnSetStatus(message);

    private void OnSetStatus(StatusMessage msg)
    {

      if(m_label != null && msg != null)
      {
        // Null or empty text hides the label instead of showing a blank one.
        m_label.Visible = !string.IsNullOrEmpty(msg.Text);
        m_label.Text = msg.Text;
      }

      if (m_bar != null && msg != null)
      {
        // If there is no hosted ProgressBar, this counts as no invoke needed. BeginInvoke only
        // queues the update, so Status returns before the bar changes.
        if (m_bar.ProgressBar?.InvokeRequired ?? false)
          m_bar.ProgressBar.BeginInvoke((SetStatusDelegate)this.InvokeSetStatus, msg.Progress);

        else
          InvokeSetStatus(msg.Progress);
      }
    }

    delegate void SetStatusDelegate(int progress);

    private void InvokeSetStatus(int progress)
    {

      // For example, progress 40 shows the bar and sets Value to 40, while -1 hides it and leaves
      // Value as it was. Value must lie within the bar's Minimum..Maximum, or setting it throws.
      if (progress >= 0)
      {
        if (!m_bar.Visible) m_bar.Visible = true;

        // Skips the assignment when the value is unchanged.
        if (m_bar.Value == progress) return;
        m_bar.Value = progress;
      }
      else
      {
        if (m_bar.Visible) m_bar.Visible = false;
      }
    }
  }
}
