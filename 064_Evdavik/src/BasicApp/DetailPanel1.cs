/*
 * Shows the control of one FormNode at a time under an optional heading in a one-column table, and
 * answers F1 help for the focused control inside it. The heading is added once in the constructor,
 * so it fills the first, auto-sized row and each node control goes to the next free cell, the row
 * that takes the remaining height. Setting current deactivates the old node, swaps the hosted
 * control when it differs, then activates the new node.
 */
using Evdavik.BaseCtrl;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.BasicApp
{
    public partial class DetailPanel1
    {
        #region Initialisierung/Aufräumen

        private readonly NavBase.Program m_program;
        private FormNode m_currentnode;
        /// <summary>
        /// Tracked apart from the node so that a node whose control is already hosted is not
        /// removed and added again.
        /// </summary>
        private Control m_currentcontrol;

        public DetailPanel1(Control formheading, NavBase.Program program)
        {
            InitializeComponent();

            // Without a heading, the first node control lands in the auto-sized first row instead
            // of the filling one.
            if (formheading != null)
            {
                formheading.Margin = Padding.Empty;
                formheading.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
                TableLayoutPanel1.Controls.Add(formheading);
            }

            // hate flicker
            DoubleBuffered = true;

            // store
            this.m_program = program;

            HelpRequested += DetailPanel_HelpRequested;
        }

        #endregion Initialisierung/Aufräumen

        #region IDetailPanel

        public FormNode current
        {
            get
            {
                return m_currentnode;
            }
            // Setter: hosts the node's control, Deactivate/Activate around it.
            set
            {
                // Deactivate runs even when the same node is assigned again, and Activate runs at
                // the end, so a reassigned node goes through both.
                m_currentnode?.Deactivate();
                m_currentnode = value;
                // A null node always takes this branch and removes the hosted control; a node
                // whose control is already hosted skips it and keeps that control in place.
                if (m_currentnode == null || !ReferenceEquals(m_currentnode.control(), m_currentcontrol))
                {
                    try
                    {
                        SuspendLayout();
                        if (m_currentcontrol != null)
                        {
                            TableLayoutPanel1.Controls.Remove(m_currentcontrol);
                            m_currentcontrol = null;
                        }
                        var ctrl = m_currentnode?.control();
                        if (ctrl != null)
                        {
                            ctrl.SuspendLayout();
                            ctrl.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right | AnchorStyles.Bottom;
                            ctrl.Margin = Padding.Empty;
                            ctrl.TabIndex = 0;
                            ctrl.Location = new System.Drawing.Point(0, 0);
                            ctrl.Dock = DockStyle.None;
                            m_currentcontrol = ctrl;
                            ctrl.ResumeLayout(true);
                            TableLayoutPanel1.Controls.Add(ctrl);
                        }
                    }
                    catch (System.Exception ex)
                    {
                        // A failure while swapping is reported, not rethrown, so Activate below
                        // still runs on the new node.
                        Central.Instance.Get(Sole.ErrorHandler).ReportError(ex);
                    }
                    finally
                    {
                        ResumeLayout(false);
                    }
                }
                m_currentnode?.Activate();
            }
        }

        #endregion IDetailPanel

        #region Help

        private void DetailPanel_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            // find the control that has the most expanded focus
            Control focus = null;
            Control c = this;
            Control tmp;
            // Descends through the child that contains focus until it reaches the control that is
            // itself focused; if the chain ends first, focus stays null and the event is left
            // unhandled.
            while (c.ContainsFocus)
            {
                tmp = c.Controls.Cast<Control>().FirstOrDefault(X => X.ContainsFocus);
                if (tmp == null)
                {
                    break;
                }
                if (tmp.Focused)
                {
                    focus = tmp;
                    break;
                }
                c = tmp;
            }

            if (focus != null)
            {
                var url = default(string);
                c = focus;
                HelpAttribute[] helpattributes = null;
                // Walks up from the focused control and stops at the first control that is an
                // IHelpPage giving a URL for the empty key, or whose own type, not inherited,
                // carries HelpAttribute; focus ends as that control.
                while (c != null && helpattributes == null && string.IsNullOrEmpty(url))
                {
                    focus = c;

                    if (focus is IHelpPage) url = ((IHelpPage)focus)[string.Empty];

                    var tmp2 = c.GetType().GetCustomAttributes(typeof(HelpAttribute), false);
                    if (tmp2 != null && tmp2.Length > 0) helpattributes = tmp2.Cast<HelpAttribute>().ToArray();
                    c = c.Parent;
                }

                if (string.IsNullOrEmpty(url) && helpattributes is object)
                {
                    var fallback = default(string);
                    foreach (var attr in helpattributes)
                    {
                        // An attribute naming the stopping control wins; otherwise the last
                        // attribute with an empty control is used, so entries ("", a) then ("", b)
                        // give b.
                        if (attr.control == focus.Name)
                        {
                            url = attr.url;
                            break;
                        }
                        else if (attr.control == string.Empty)
                        {
                            fallback = attr.url;
                        }
                    }

                    if (string.IsNullOrEmpty(url)) url = fallback;
                }

                // Called even when no URL was found, so the event is handled whenever a focused
                // control exists.
                m_program.Help.ContextHelp(url);
                hlpevent.Handled = true;
            }
        }

        #endregion Help

        #region Hilfsmethoden für ParentDecorator: ParentControl-Funktionen in DecorationPanel anbieten

        /// <summary>
        /// Paints this panel, then each direct child, into the given Graphics using the same clip
        /// rectangle; grandchildren are not visited.
        /// </summary>
        public void PaintToGraphic(System.Drawing.Graphics g, System.Drawing.Rectangle clipRect)
        {
            var pe = new PaintEventArgs(g, clipRect);
            OnPaintBackground(pe);
            OnPaint(pe);
            InvokePaint(this, pe);
            foreach (Control c in Controls)
                InvokePaint(c, pe);
        }

        public void SetFullScreen(bool fullscreen)
        {
        }

        #endregion Hilfsmethoden für ParentDecorator: ParentControl-Funktionen in DecorationPanel anbieten
    }
}
