/*
 * Acts as a single IStyleControl for a list of child style controls. Loading and storing values
 * pass the same dictionary to each child in list order. An edit in any child is raised again as
 * this panel's ValueModified, with the child, not the panel, as sender. Both value methods are
 * explicit interface members, so they are reached only through an IStyleControl reference.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections;
using Evdavik.Styles;

namespace Evdavik.StyleEditor
{
    public class StylePanel : UserControl, IStyleControl
    {
        protected List<IStyleControl> m_stylecontrols;

        public StylePanel()
        {
            m_stylecontrols = new List<IStyleControl>();
        }
        public event EventHandler ValueModified;

        /// <summary>
        /// Children are subscribed only here on load, so a child added to m_stylecontrols later is
        /// not forwarded.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            foreach (IStyleControl styleControl in m_stylecontrols)
            {
                styleControl.ValueModified += OnValueModified;
            }
        }
        void IStyleControl.SetSelectedValue(IDictionary<string, StyleValue> values)
        {
            foreach (IStyleControl styleControl in m_stylecontrols)
            {
                styleControl.SetSelectedValue(values);
            }
        }

        void IStyleControl.GetSelectedValue(IDictionary<string, StyleValue> values)
        {
            foreach (IStyleControl styleControl in m_stylecontrols)
            {
                styleControl.GetSelectedValue(values);
            }
        }
        private void OnValueModified(object sender, EventArgs e)
        {
            if (ValueModified != null)
                ValueModified(sender, e);
        }
    }
}
