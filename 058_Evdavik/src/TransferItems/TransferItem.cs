/*
 * Binds a form control to a named member of a container and copies the value between them. Reads
 * and writes go through the ITransferContainer indexer when the container is one; otherwise they
 * use a public instance property or field found by case-insensitive reflection, converting the
 * value to the member's type. DataToForm shows the value as text. The control's Validating event
 * runs validate, sets the error mark and, on success, calls FormToData.
 */
using System;
using System.Reflection;
using System.Windows.Forms;

namespace Evdavik.TransferItems {
    /// <summary>
    /// Binds one form control to one data member (dataitem) of a container: an
    /// ITransferContainer, or any object with a property or field of that name. The base class
    /// transfers the control's text.
    /// </summary>
    public class TransferItem {
        public delegate void ValidatedEventHandler();
        public delegate void DataChangedEventHandler();
        public event ValidatedEventHandler validated;
        public event DataChangedEventHandler DataChanged;

        public Control formitem;
        public object container;
        public readonly string dataitem;
        public ErrorProvider errorprovider;
        protected bool m_readonly;
        private bool m_disabled;

        public TransferItem(Control formitem, object container, string dataitem) {
            this.formitem = formitem;
            this.container = container;
            this.dataitem = dataitem;
            // Subscribing here ties every validation of the control to OnValidating; a null
            // control is never bound.
            if (formitem != null) formitem.Validating += OnValidating;
        }

        public string Reference => dataitem;

        public bool ReadOnly {
            get => m_readonly;
            set => m_readonly = value;
        }

        public bool Disabled {
            get => m_disabled;
            set {
                m_disabled = value;
                // Disabling also greys out the control, so the user cannot edit it.
                if (formitem != null) formitem.Enabled = !value;
            }
        }

        /// <summary>The container's value; setting it raises DataChanged.</summary>
        protected object data {
            get {
                if (container is ITransferContainer tc) return tc[dataitem];
                var m = Member();
                if (m is PropertyInfo p) return p.GetValue(container, null);
                if (m is FieldInfo f) return f.GetValue(container);
                // Getting the value fails when no member of that name exists or the container is
                // null.
                throw new MissingMemberException(container?.GetType().FullName, dataitem);
            }
            set {
                if (container is ITransferContainer tc) tc[dataitem] = value;
                else {
                    var m = Member();
                    if (m is PropertyInfo p) p.SetValue(container, Convert(value, p.PropertyType), null);
                    else if (m is FieldInfo f) f.SetValue(container, Convert(value, f.FieldType));
                    else throw new MissingMemberException(container?.GetType().FullName, dataitem);
                }
                // Raised after every write through this setter, whichever path stored the value.
                DataChanged?.Invoke();
            }
        }

        private MemberInfo Member() {
            const BindingFlags bf = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;
            var t = container?.GetType();
            // A property wins over a field of the same name; IgnoreCase lets "Name" match a member
            // named "name".
            return (MemberInfo)t?.GetProperty(dataitem, bf) ?? t?.GetField(dataitem, bf);
        }

        private static object Convert(object value, Type type) {
            // A null or already matching value passes unchanged; for an int? member, the text "5"
            // is converted with the underlying type int.
            if (value == null || type.IsInstanceOfType(value)) return value;
            return System.Convert.ChangeType(value, Nullable.GetUnderlyingType(type) ?? type);
        }

        public virtual void DataToForm() {
            formitem.Text = data?.ToString() ?? string.Empty;
        }

        public virtual void FormToData() {
            // The stored value's text is compared with the control's text, so an unchanged entry
            // neither writes nor raises DataChanged.
            if (!m_readonly & !Disabled && !Equals(data?.ToString() ?? string.Empty, formitem.Text))
                data = formitem.Text;
        }

        /// <summary>Checks the control's content; a false result gives the reason in comment.</summary>
        public virtual bool validate(ref string comment) {
            return true;
        }

        private void OnValidating(object sender, System.ComponentModel.CancelEventArgs e) {
            string comment = string.Empty;
            bool ok = validate(ref comment);
            // An empty message clears the control's error mark when the check passes.
            errorprovider?.SetError(formitem, ok ? string.Empty : comment);
            if (ok && !Disabled) { FormToData(); validated?.Invoke(); } // a disabled item (another node's on a shared form) neither writes nor redraws
        }
    }
}
