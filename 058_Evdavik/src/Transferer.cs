/*
 * Coordinates a set of TransferItems that copy values between form controls and a data container.
 * DataToForm and FormToData run every item in order while Status shows the direction. A cast or
 * format failure is wrapped in a new exception named after the item's Reference. Change
 * notifications from items are forwarded at once, except during FormToData, where they are
 * collected into a single DataChanged at the end. All items share one ErrorProvider, and Disabled
 * and Container are copied to each item.
 */
using Evdavik.TransferItems;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik {
    public class Transferer {
        public delegate void DataChangedEventHandler();
        public delegate void DataUpdatedEventHandler();
        public delegate void ValidatedEventHandler();

        [Flags()]
        public enum transferstatus {
            inaktiv = 0,
            toform = 1,
            fromform = 2,
            // no transfer running (039 PlanGuvNode)
            ok = inaktiv
        }
        protected List<TransferItem> items;
        public bool AutoUpdate;
        public System.Windows.Forms.ErrorProvider errorprovider;
        protected transferstatus m_status;
        /// <summary>
        /// Set by OnDataChanged while FormToData runs. FormToData clears it first and reads it at
        /// the end.
        /// </summary>
        protected bool changed;
        protected bool m_Disabled;
        protected object m_Container;

        public event DataChangedEventHandler DataChanged;

        public event DataUpdatedEventHandler DataUpdated;

        public event ValidatedEventHandler Validated;

        public Transferer(System.Windows.Forms.Control containercontrol) {
            items = new List<TransferItem>();
            AutoUpdate = false;
            // The control must be a ContainerControl, such as a Form or UserControl, or the cast
            // throws.
            errorprovider = new System.Windows.Forms.ErrorProvider() { ContainerControl = (System.Windows.Forms.ContainerControl)containercontrol, BlinkRate = 200 };
        }

        public void add(TransferItem t) {
            if (t != null) {
                // The item gets the shared error provider and its events are wired to this
                // transferer. A null item is ignored.
                t.errorprovider = this.errorprovider;
                items.Add(t);
                t.validated += OnItemValidated;
                t.DataChanged += OnDataChanged;
            }
        }

        public object Container {
            get { return m_Container; }
            set { SetContainer(value); }
        }

        public bool Disabled {
            get { return m_Disabled; }
            set {
                m_Disabled = value;
                foreach (TransferItem i in items) i.Disabled = value;
            }
        }

        public TransferItem this[int index] {
            get {
                return items[index];
            }
            set {
                // The old item's events are unhooked first, so it no longer reports to this
                // transferer.
                TransferItem old = items[index];
                if (old != null) {
                    old.validated -= OnItemValidated;
                    old.DataChanged -= OnDataChanged;
                }
                if (value != null) {
                    value.errorprovider = this.errorprovider;
                    value.validated += OnItemValidated;
                    value.DataChanged += OnDataChanged;
                }
                items[index] = value;
            }
        }

        public TransferItem this[string reference] {
            get {
                // Matches Reference ignoring case. Returns the first match, or null when no item
                // matches.
                return items.FirstOrDefault(x => string.Equals(x.Reference, reference, StringComparison.OrdinalIgnoreCase));
            }
        }

        public transferstatus Status {
            get { return m_status; }
        }

        public TransferItem[] TransferItems {
            get {
                return items.ToArray();
            }
        }

        public void DataToForm() {
            m_status = transferstatus.toform;
            try {
                foreach (TransferItem i in items) {
                    try {
                        i.DataToForm();
                    } catch (InvalidCastException x) {
                        // Only cast and format failures are wrapped; the inner exception is kept
                        // and the message names the item. Other exceptions pass through unchanged.
                        // In both cases the items after the failing one are not processed.
                        throw new InvalidCastException(i.Reference, x);
                    } catch (FormatException x) {
                        throw new FormatException(i.Reference, x);
                    }
                }
            } finally {
                m_status = transferstatus.inaktiv;
            }
        }

        public void FormToData() {
            m_status = transferstatus.fromform;

            changed = false;
            try {
                foreach (TransferItem i in items) {
                    try {
                        i.FormToData();
                    } catch (InvalidCastException x) {
                        throw new InvalidCastException(i.Reference, x);
                    } catch (FormatException x) {
                        throw new FormatException(i.Reference, x);
                    }
                }
                // DataUpdated fires only if every item succeeded, while the finally block resets
                // the status even on failure.
                DataUpdated?.Invoke();
            } finally {
                m_status = transferstatus.inaktiv;
            }
            // Raised at most once per call, only if some item reported a change. It is skipped
            // when an item threw.
            if (changed)
                DataChanged?.Invoke();
        }

        public void OnDataChanged() {
            // During DataToForm or while inactive the event is forwarded at once; only during
            // FormToData is it deferred.
            if (m_status != transferstatus.fromform) {
                DataChanged?.Invoke();
            } else {
                changed = true;
            }
        }

        protected void OnItemValidated() {
            Validated?.Invoke();
            // With AutoUpdate on, a single item's validation refreshes every control from the
            // data.
            if (AutoUpdate)
                this.DataToForm();
        }

        public void SetContainer(object container) {
            m_Container = container;
            // Each item present now gets the new container. Items added later keep the container
            // they were created with.
            items.ForEach(x => x.container = container);
        }
    }
}
