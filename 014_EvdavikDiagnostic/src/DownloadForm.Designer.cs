using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Evdavik.Diagnostic
{
    public class DownloadForm : Form
    {
        #region Fields (2) 

        protected System.Threading.Thread m_thread;
        private WorkerThreadHandler m_download;

        #endregion Fields 

        #region Constructors (1) 

        public DownloadForm()
        {
            InitializeComponent();
        }

        #endregion Constructors 

        #region Methods (5) 


        // Public Methods (3) 

        public void Download()
        {
            m_download = new WorkerThreadHandler();
            m_download.url = url;
            m_download.filename = filename;
            m_download.Tick += new WorkerThreadHandler.TickHandler(OnTick);
            m_download.EndThread += new WorkerThreadHandler.EndThreadHandler(OnExit);
            m_thread = new System.Threading.Thread(new System.Threading.ThreadStart(m_download.Download));
            m_thread.Name = "Created at " + System.DateTime.Now.ToString();
            m_thread.Start();
        }

        public void OnTick(int percent, int bps, long len, int secondsleft)
        {
            if (InvokeRequired)
            {
                Invoke(new WorkerThreadHandler.TickHandler(OnTick), new object[] { percent, bps, len, secondsleft });
                return;
            }
            Progress.Value = percent;
            if (m_download != null)
                FileSize.Text = String.Format("{0:0.0} KByte", (m_download.filelength / 1024.0));
            FileDown.Text = String.Format("{0:0.0} KByte", (len / 1024.0));
            TimeLeft.Text = String.Format("{0:0}", (new TimeSpan(((long)secondsleft) * 10000000)).ToString());
            Speed.Text = String.Format("{0:0.0} KB/s", (bps / 1024.0));
        }

        public void OnExit()
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new WorkerThreadHandler.EndThreadHandler(OnExit));
                return;
            }
            filename = m_download.filename;
            if (m_download.exception == null)
                this.DialogResult = DialogResult.OK;
            else
                this.DialogResult = DialogResult.Cancel;

            Close();
        }

        // Protected Methods (1) 

        protected override void OnLoad(EventArgs e)
        {
            Download();
        }

        // Private Methods (1) 

        private void Cancel_Click(object sender, EventArgs e)
        {
            if (m_thread != null)
                m_thread.Abort();
        }

        #endregion Methods 

        #region Fields (2) 

        public string url;
        public System.IO.FileInfo filename;

        #endregion Fields 

        #region Protected Methods (1) 

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.Speed = new System.Windows.Forms.Label();
            this.TimeLeft = new System.Windows.Forms.Label();
            this.LSpeed = new System.Windows.Forms.Label();
            this.LRemaining = new System.Windows.Forms.Label();
            this.FileDown = new System.Windows.Forms.Label();
            this.FileSize = new System.Windows.Forms.Label();
            this.Ltransfered = new System.Windows.Forms.Label();
            this.LFilesize = new System.Windows.Forms.Label();
            this.Cancel = new System.Windows.Forms.Button();
            this.Progress = new System.Windows.Forms.ProgressBar();
            this.SuspendLayout();
            // 
            // Speed
            // 
            this.Speed.Location = new System.Drawing.Point(248, 22);
            this.Speed.Name = "Speed";
            this.Speed.Size = new System.Drawing.Size(68, 14);
            this.Speed.TabIndex = 20;
            this.Speed.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // TimeLeft
            // 
            this.TimeLeft.Location = new System.Drawing.Point(248, 4);
            this.TimeLeft.Name = "TimeLeft";
            this.TimeLeft.Size = new System.Drawing.Size(68, 16);
            this.TimeLeft.TabIndex = 19;
            this.TimeLeft.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // LSpeed
            // 
            this.LSpeed.Location = new System.Drawing.Point(160, 22);
            this.LSpeed.Name = "LSpeed";
            this.LSpeed.Size = new System.Drawing.Size(88, 14);
            this.LSpeed.TabIndex = 18;
            this.LSpeed.Text = "Geschwindigkeit";
            // 
            // LRemaining
            // 
            this.LRemaining.Location = new System.Drawing.Point(160, 4);
            this.LRemaining.Name = "LRemaining";
            this.LRemaining.Size = new System.Drawing.Size(80, 16);
            this.LRemaining.TabIndex = 17;
            this.LRemaining.Text = "Restzeit ca.";
            // 
            // FileDown
            // 
            this.FileDown.Location = new System.Drawing.Point(70, 22);
            this.FileDown.Name = "FileDown";
            this.FileDown.Size = new System.Drawing.Size(84, 14);
            this.FileDown.TabIndex = 16;
            this.FileDown.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // FileSize
            // 
            this.FileSize.Location = new System.Drawing.Point(70, 4);
            this.FileSize.Name = "FileSize";
            this.FileSize.Size = new System.Drawing.Size(84, 16);
            this.FileSize.TabIndex = 15;
            this.FileSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Ltransfered
            // 
            this.Ltransfered.Location = new System.Drawing.Point(6, 22);
            this.Ltransfered.Name = "Ltransfered";
            this.Ltransfered.Size = new System.Drawing.Size(60, 14);
            this.Ltransfered.TabIndex = 14;
            this.Ltransfered.Text = "übertragen";
            // 
            // LFilesize
            // 
            this.LFilesize.Location = new System.Drawing.Point(6, 4);
            this.LFilesize.Name = "LFilesize";
            this.LFilesize.Size = new System.Drawing.Size(60, 16);
            this.LFilesize.TabIndex = 13;
            this.LFilesize.Text = "Dateigröße";
            // 
            // Cancel
            // 
            this.Cancel.Location = new System.Drawing.Point(244, 68);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new System.Drawing.Size(75, 23);
            this.Cancel.TabIndex = 12;
            this.Cancel.Text = "Abbrechen";
            this.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Cancel.Click += new System.EventHandler(this.Cancel_Click);
            // 
            // Progress
            // 
            this.Progress.Location = new System.Drawing.Point(8, 42);
            this.Progress.Name = "Progress";
            this.Progress.Size = new System.Drawing.Size(310, 16);
            this.Progress.Step = 1;
            this.Progress.TabIndex = 11;
            // 
            // DownloadForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(325, 100);
            this.Controls.Add(this.Speed);
            this.Controls.Add(this.TimeLeft);
            this.Controls.Add(this.LSpeed);
            this.Controls.Add(this.LRemaining);
            this.Controls.Add(this.FileDown);
            this.Controls.Add(this.FileSize);
            this.Controls.Add(this.Ltransfered);
            this.Controls.Add(this.LFilesize);
            this.Controls.Add(this.Cancel);
            this.Controls.Add(this.Progress);
            this.Name = "DownloadForm";
            this.Text = "DownloadForm";
            this.ResumeLayout(false);
        }

        #endregion

        #endregion Protected Methods 

        private IContainer components;
        internal Label Speed;
        internal Label TimeLeft;
        internal Label LSpeed;
        internal Label LRemaining;
        internal Label FileDown;
        internal Label FileSize;
        internal Label Ltransfered;
        internal Label LFilesize;
        internal System.Windows.Forms.Button Cancel;
        internal System.Windows.Forms.ProgressBar Progress;
    }
}
