/*
 * A three-state check box, shown as a push button, that edits the one boolean style value named by
 * PropertyName. Checked and Unchecked mean true and false. Indeterminate means the key is absent
 * from the loaded set, or is stored as a null entry on the way out. Each state change raises
 * ValueModified.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using Evdavik.Styles;
using System.Collections;

namespace Evdavik.StyleEditor
{
    public class ThreeStateButton : CheckBox, IStyleControl
    {
        public string PropertyName;
        public ThreeStateButton()
        {
            Appearance = System.Windows.Forms.Appearance.Button;
            ThreeState = true;
        }

        protected override void OnCheckStateChanged(EventArgs e)
        {
            base.OnCheckStateChanged(e);
            if (ValueModified != null)
                ValueModified(this, e);
        }
        public event EventHandler ValueModified;

        void IStyleControl.SetSelectedValue(IDictionary<string, StyleValue> content)
        {
            // Both directions throw InvalidConstraintException, naming the control, when
            // PropertyName is null or empty.
            if (string.IsNullOrEmpty(PropertyName))
                throw new InvalidConstraintException(string.Format("PropertyName of {0} not set", Name));

            StyleValue value;
            if (content.TryGetValue(PropertyName, out value))
            {
                // The stored value must unbox as a bool.
                bool b = (bool)value.Value;
                // Setting CheckState here raises OnCheckStateChanged when the state changes, so
                // loading values can also raise ValueModified.
                CheckState = b ? CheckState.Checked : CheckState.Unchecked;
            }
            else
                CheckState = CheckState.Indeterminate;
        }

        void IStyleControl.GetSelectedValue(IDictionary<string, StyleValue> content)
        {
            if (string.IsNullOrEmpty(PropertyName))
                throw new InvalidConstraintException(string.Format("PropertyName of {0} not set", Name));

            // Indeterminate stores a null entry under the key. The other two states write into the
            // entry already there, so one must exist and be non-null for them.
            if (CheckState == CheckState.Indeterminate)
                content[PropertyName] = null;
            else if (CheckState == CheckState.Checked)
                content[PropertyName].Value = true;
            else
                content[PropertyName].Value = false;
        }
    }
}
