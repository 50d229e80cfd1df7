/*
 * Shows progress for a RunSimulation run and closes itself when the run ends. StartIt starts the
 * run and a 500 ms timer, whose ticks arrive on pool threads, read ProgressPercent and marshal it
 * to the progress bar. When the form becomes visible, a one-shot thread-pool wait on the run's
 * Finished handle is registered, and its callback invokes StopIt on the UI thread. m_sim must be
 * set before the form is shown and before StartIt.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Timers;
using System.Windows.Forms;
using System.Threading;
using Evdavik.Aggr;

namespace StratNav.Import
{
    public class FormBatchImport : Form
    {
        protected System.Timers.Timer m_timer;
        /// <summary>
        /// Set by the caller; StopIt clears it to null, and the timer reads it with Volatile.Read
        /// so a tick racing with StopIt sees either the run or null.
        /// </summary>
        public Evdavik.Aggr.RunSimulation m_sim;
        protected delegate void StopItHandler();
        private delegate void ProgressHandler(float f);

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.ProgressBar ProgressBar1;

        public FormBatchImport()
        {
            InitializeComponent();
            m_timer = new System.Timers.Timer(500) { Enabled = false };
            m_timer.Elapsed += OnTimerCallback;
        }

        private void OnFinishedCallback(object state, bool timeout)
        {
            if (!InvokeRequired)
            {
                this.StopIt();
                return;
            }
            Invoke(new StopItHandler(StopIt));
        }

        /// <summary>
        /// Runs on the UI thread, re-invoking itself there when called from the timer.
        /// </summary>
        private void OnProgress(float f)
        {
            if (!InvokeRequired)
            {
                // ProgressPercent is used as a fraction: 0.42 gives floor(42.0) = 42, and 1.3 is
                // capped to 100.
                int i = Math.Min(100, (int)Math.Floor(f * 100f));
                ProgressBar1.Value = i;
                this.Update();
                return;
            }
            Invoke(new ProgressHandler(OnProgress), f);
        }

        private void OnTimerCallback(object sender, ElapsedEventArgs args)
        {
            var sim = Volatile.Read(ref m_sim);
            // Checking Enabled drops ticks still queued after StopIt stopped the timer.
            if (((System.Timers.Timer)sender).Enabled && sim != null)
                OnProgress(sim.ProgressPercent);
        }

        public void StartIt()
        {
            m_sim.Start();
            m_timer.Start();
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // The wait is registered each time the form is shown, when it has its handle (StopIt is
            // invoked on it); a run that has already ended still signals (Finished stays set). -1
            // means no timeout, true fires once.
            if (Visible && m_sim != null)
                ThreadPool.RegisterWaitForSingleObject(m_sim.Finished, OnFinishedCallback, null, -1, true);
        }

        /// <summary>
        /// Stops polling, clears the run, shows full progress and closes the form.
        /// </summary>
        protected void StopIt()
        {
            m_timer.Stop();
            m_sim = null;
            ProgressBar1.Value = 100;
            ProgressBar1.Update();
            this.Close();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.Label1 = new System.Windows.Forms.Label();
            this.ProgressBar1 = new System.Windows.Forms.ProgressBar();
            this.SuspendLayout();
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.Location = new System.Drawing.Point(12, 27);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(39, 13);
            this.Label1.TabIndex = 0;
            this.Label1.Text = "Label1";
            // 
            // ProgressBar1
            // 
            this.ProgressBar1.Location = new System.Drawing.Point(15, 55);
            this.ProgressBar1.Name = "ProgressBar1";
            this.ProgressBar1.Size = new System.Drawing.Size(100, 23);
            this.ProgressBar1.TabIndex = 1;
            // 
            // FormBatchImport
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(284, 264);
            this.ControlBox = false;
            this.Controls.Add(this.ProgressBar1);
            this.Controls.Add(this.Label1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormBatchImport";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "Importing ...";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
