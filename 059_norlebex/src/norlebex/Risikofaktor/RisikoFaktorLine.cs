/*
 * One grid row per risk factor. It shows the label, the id and FormRFProcess.T expected values,
 * and keeps those values current. The row always listens to the preview manager: a manual preview
 * recomputes the values, and a change of the automatic-preview setting subscribes to or
 * unsubscribes from the factor's own change events. Factor events may arrive off the UI thread, so
 * updates are marshalled to the grid's thread. Dispose detaches all handlers.
 */
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Forms;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace norlebex.Risikofaktor
{
    using Risikofaktor = Evdavik.TimeSeries.Risikofaktor;

    internal class RisikoFaktorLine : IDisposable
    {
        private readonly Risikofaktor _risikofaktor;
        private readonly DataGridViewRow _row;
        private readonly AutomaticPreviewManager m_manager;
        /// <summary>
        /// Tracks whether the factor's events are attached, which keeps Subscribe from adding the
        /// handlers twice.
        /// </summary>
        private bool m_subscribed;
        private delegate void EmptyProc();

        public RisikoFaktorLine(AutomaticPreviewManager manager, string label, Risikofaktor risikofaktor)
        {
            m_manager = manager ?? throw new ArgumentNullException();
            // The manager handlers are attached for the object's whole lifetime and removed only
            // in Dispose.
            m_manager.ManualPreview += M_manager_ManualPreview;
            manager.AutoPreviewChanged += Manager_AutoPreviewChanged;
            _risikofaktor = risikofaktor ?? throw new ArgumentNullException();

            _row = new DataGridViewRow();
            var c = new DataGridViewTextBoxCell { ValueType = typeof(string), Value = label };
            _row.Cells.Add(c);
            c = new DataGridViewTextBoxCell { ValueType = typeof(string), Value = risikofaktor.id };
            _row.Cells.Add(c);

            // Columns 0 and 1 hold the label and the id; expected value i goes into column i + 2,
            // the layout Update relies on.
            for (int i = 0; i < FormRFProcess.T; i++)
            {
                c = new DataGridViewTextBoxCell
                {
                    ValueType = typeof(double),
                    Value = risikofaktor.Erwartungswert(i),
                    Style = { Format = "0.00##" }
                };
                _row.Cells.Add(c);
            }

            // With automatic preview on, the row tracks the factor from the start; otherwise it
            // waits for a manual preview.
            if (m_manager.AutomaticPreview)
            {
                Subscribe();
            }
        }

        public DataGridViewRow Row { get => _row; }

        /// <summary>
        /// Subscribes when automatic preview turns on and unsubscribes when it turns off. The
        /// m_subscribed checks keep repeated notifications from changing anything.
        /// </summary>
        private void Manager_AutoPreviewChanged(object sender, EventArgs e)
        {
            if (m_manager.AutomaticPreview)
            {
                if (!m_subscribed)
                {
                    if (_risikofaktor != null)
                    {
                        Subscribe();
                    }
                }
                return;
            }
            else
            {
                if (m_subscribed)
                {
                    if (_risikofaktor != null)
                    {
                        Unsubscribe();
                    }
                }
            }
        }

        private void M_manager_ManualPreview(object sender, EventArgs e)
        {
            Update();
        }

        private void Subscribe()
        {
            if (m_subscribed)
            {
                // A second subscription would attach duplicate handlers, so it throws instead.
                throw new InvalidOperationException();
            }
            _risikofaktor.PropertyChanged += PropertyChanged;
            _risikofaktor.StateChanged += StateChanged;
            m_subscribed = true;
        }

        private void Unsubscribe()
        {
            _risikofaktor.PropertyChanged -= PropertyChanged;
            _risikofaktor.StateChanged -= StateChanged;
            m_subscribed = false;
        }

        /// <summary>
        /// True only while the row belongs to a DataGridView.
        /// </summary>
        public bool IsValid { get => _row?.DataGridView != null; }

        /// <summary>
        /// Removes the factor events and the manager event handlers.
        /// </summary>
        public void Dispose()
        {
            m_manager.ManualPreview -= M_manager_ManualPreview;
            m_manager.AutoPreviewChanged -= Manager_AutoPreviewChanged;
            // Removing a handler that was never attached has no effect in C#, so this also holds
            // when automatic preview was off.
            Unsubscribe();
        }

        /// <summary>
        /// Only the Ready state refreshes the values. A row that is not in a grid is skipped, and
        /// Invoke runs Update on the grid's thread and waits for it to finish.
        /// </summary>
        private void StateChanged(Risikofaktor.TempState state)
        {
            if (state == Risikofaktor.TempState.Ready)
            {
                if (_row.DataGridView == null)
                {
                    return;
                }
                if (_row.DataGridView.InvokeRequired)
                {
                    _row.DataGridView.Invoke(new EmptyProc(Update));
                }
                else
                {
                    Update();
                }
            }
        }

        /// <summary>
        /// Every property change recomputes all expected values, on the grid's thread when called
        /// from another one.
        /// </summary>
        private void PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (_row.DataGridView == null)
            {
                return;
            }

            if (_row.DataGridView.InvokeRequired)
            {
                _row.DataGridView.Invoke(new EmptyProc(Update));
            }
            else
            {
                Update();
            }
        }

        /// <summary>
        /// Recomputes every expected value into the same cells filled by the constructor.
        /// </summary>
        private void Update()
        {
            for (int i = 0; i < FormRFProcess.T; i++)
            {
                _row.Cells[i + 2].Value = _risikofaktor.Erwartungswert(i);
            }
        }
    }
}
