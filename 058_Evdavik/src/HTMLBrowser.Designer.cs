using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Evdavik {
    [DesignerGenerated()]
    public class HTMLBrowser : Form {
        // Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
        [DebuggerNonUserCode()]
        override protected void Dispose(bool disposing) {
            try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            } finally {
                base.Dispose(disposing);
            }
        }

        // Wird vom Windows Form-Designer benötigt.
        private System.ComponentModel.IContainer components;
        internal virtual System.Windows.Forms.WebBrowser HTMLWebBrowser { get { return webBrowser; } [MethodImpl(MethodImplOptions.Synchronized)] set { webBrowser = value; } }
        private System.Uri m_htmldoc;
        private System.Windows.Forms.WebBrowser webBrowser;

        public HTMLBrowser(string url) {
            InitializeComponent();
            var newurl = new System.Uri(url);
            HTMLWebBrowser.Url = newurl;
        }

        // Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        // Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
        // Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        [DebuggerStepThrough()]
        private void InitializeComponent() {
            HTMLWebBrowser = new System.Windows.Forms.WebBrowser();
            SuspendLayout();
            // 
            // HTMLWebBrowser
            // 
            HTMLWebBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            HTMLWebBrowser.Location = new System.Drawing.Point(0, 0);
            HTMLWebBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            HTMLWebBrowser.Name = "HTMLWebBrowser";
            HTMLWebBrowser.Size = new System.Drawing.Size(473, 396);
            HTMLWebBrowser.TabIndex = 0;
            // 
            // HTMLBrowser
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(473, 396);
            Controls.Add(HTMLWebBrowser);
            Name = "HTMLBrowser";
            Text = "HTMLBrowser";
            ResumeLayout(false);
        }
    }
}
