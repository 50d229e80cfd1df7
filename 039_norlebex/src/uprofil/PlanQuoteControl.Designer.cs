using Evdavik.BaseCtrl;
using Evdavik.Formatting;
//using Evdavik.Formatting.Definitions;
using System.Windows.Forms;

namespace norlebex.uprofil
{
    partial class PlanQuoteControl
    {
        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.ApplyButton = new System.Windows.Forms.Button();
            this.LabelProzent = new System.Windows.Forms.Label();
            this.VorgabeControl = new System.Windows.Forms.Label();
            this.ProzentControl = new Evdavik.BaseCtrl.PercentBox();
            this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.CurrencyControl = new System.Windows.Forms.Label();
            this.InputControl = new System.Windows.Forms.TextBox();
            this.LabelControl = new System.Windows.Forms.Label();
            this.ApplyQuote = new System.Windows.Forms.Button();
            this.ProzentQuote = new System.Windows.Forms.Label();
            this.Quote = new Evdavik.BaseCtrl.PercentBox();
            this.SuspendLayout();
            // 
            // ApplyButton
            // 
            this.ApplyButton.BackColor = System.Drawing.Color.Lavender;
            this.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.ApplyButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ApplyButton.Location = new System.Drawing.Point(438, 1);
            this.ApplyButton.Name = "ApplyButton";
            this.ApplyButton.Size = new System.Drawing.Size(20, 18);
            this.ApplyButton.TabIndex = 242;
            this.ApplyButton.TabStop = false;
            this.ApplyButton.Text = ">";
            // 
            // LabelProzent
            // 
            this.LabelProzent.Location = new System.Drawing.Point(422, 0);
            this.LabelProzent.Name = "LabelProzent";
            this.LabelProzent.Size = new System.Drawing.Size(12, 20);
            this.LabelProzent.TabIndex = 246;
            this.LabelProzent.Text = "%";
            this.LabelProzent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // VorgabeControl
            // 
            this.VorgabeControl.BackColor = System.Drawing.Color.LightSteelBlue;
            this.VorgabeControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.VorgabeControl.Location = new System.Drawing.Point(274, 0);
            this.VorgabeControl.Name = "VorgabeControl";
            this.VorgabeControl.Size = new System.Drawing.Size(100, 20);
            this.VorgabeControl.TabIndex = 245;
            this.VorgabeControl.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ProzentControl
            // 
            this.ProzentControl.ErrorProvider = this.ErrorProvider1;
            this.ProzentControl.Location = new System.Drawing.Point(378, 0);
            this.ProzentControl.Name = "ProzentControl";
            this.ProzentControl.Size = new System.Drawing.Size(44, 20);
            this.ProzentControl.TabIndex = 241;
            this.ProzentControl.TabStop = false;
            this.ProzentControl.Text = "";
            this.ProzentControl.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // CurrencyControl
            // 
            this.CurrencyControl.Location = new System.Drawing.Point(572, 0);
            this.CurrencyControl.Name = "CurrencyControl";
            this.CurrencyControl.Size = new System.Drawing.Size(28, 20);
            this.CurrencyControl.TabIndex = 244;
            this.CurrencyControl.Text = "€";
            this.CurrencyControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // InputControl
            // 
            this.InputControl.Location = new System.Drawing.Point(468, 0);
            this.InputControl.Name = "InputControl";
            this.InputControl.TabIndex = 243;
            this.InputControl.Text = "";
            this.InputControl.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // LabelControl
            // 
            this.LabelControl.Name = "LabelControl";
            this.LabelControl.Size = new System.Drawing.Size(278, 20);
            this.LabelControl.TabIndex = 247;
            this.LabelControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ApplyQuote
            // 
            this.ApplyQuote.BackColor = System.Drawing.Color.Lavender;
            this.ApplyQuote.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.ApplyQuote.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ApplyQuote.Location = new System.Drawing.Point(592, 1);
            this.ApplyQuote.Name = "ApplyQuote";
            this.ApplyQuote.Size = new System.Drawing.Size(20, 18);
            this.ApplyQuote.TabIndex = 248;
            this.ApplyQuote.TabStop = false;
            this.ApplyQuote.Text = "<";
            // 
            // ProzentQuote
            // 
            this.ProzentQuote.Location = new System.Drawing.Point(664, 0);
            this.ProzentQuote.Name = "ProzentQuote";
            this.ProzentQuote.Size = new System.Drawing.Size(12, 20);
            this.ProzentQuote.TabIndex = 250;
            this.ProzentQuote.Text = "%";
            this.ProzentQuote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Quote
            // 
            this.Quote.ErrorProvider = this.ErrorProvider1;
            this.Quote.Location = new System.Drawing.Point(620, 0);
            this.Quote.MaxValue = 1.7976931348623157E+308D;
            this.Quote.MinValue = 0D;
            this.Quote.Name = "Quote";
            this.Quote.Size = new System.Drawing.Size(44, 20);
            this.Quote.TabIndex = 249;
            this.Quote.TabStop = false;
            this.Quote.Text = "";
            this.Quote.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // PlanQuoteControl
            // 
            this.Controls.Add(this.ProzentQuote);
            this.Controls.Add(this.Quote);
            this.Controls.Add(this.ApplyQuote);
            this.Controls.Add(this.ApplyButton);
            this.Controls.Add(this.LabelProzent);
            this.Controls.Add(this.VorgabeControl);
            this.Controls.Add(this.ProzentControl);
            this.Controls.Add(this.CurrencyControl);
            this.Controls.Add(this.InputControl);
            this.Controls.Add(this.LabelControl);
            this.Name = "PlanQuoteControl";
            this.Size = new System.Drawing.Size(690, 20);
            this.ResumeLayout(false);

        }

        #endregion

        internal ErrorProvider ErrorProvider1;
        public Label VorgabeControl;
        public Button ApplyQuote;
        protected Label CurrencyControl;
        protected TextBox InputControl;
        protected Label LabelControl;
        protected Button ApplyButton;
        protected PercentBox Quote;
        protected Label ProzentQuote;
        public PercentBox ProzentControl;
        protected Label LabelProzent;
    }
}
