namespace Evdavik.BasicApp
{
  partial class NumberFormatPage
  {
    /// <summary> 
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose( bool disposing )
    {
      try
      {
        if ( disposing && ( components != null ) )
        {
          components.Dispose();
        }
      }
      finally
      {
        base.Dispose( disposing );
      }
    }

    #region Component Designer generated code

    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.LCurrency = new System.Windows.Forms.Label();
      this.LDecimal = new System.Windows.Forms.Label();
      this.CurrencyText = new System.Windows.Forms.TextBox();
      this.Digits = new Evdavik.BaseCtrl.IntBox();
      this.ListBox1 = new System.Windows.Forms.ListBox();
      this.LExponent = new System.Windows.Forms.Label();
      this.ExponentBox = new System.Windows.Forms.ComboBox();
      this.tableLayoutPanel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // tableLayoutPanel1
      // 
      this.tableLayoutPanel1.AutoSize = true;
      this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.tableLayoutPanel1.ColumnCount = 3;
      this.tableLayoutPanel1.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Absolute, 100F ) );
      this.tableLayoutPanel1.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle() );
      this.tableLayoutPanel1.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle() );
      this.tableLayoutPanel1.Controls.Add( this.LCurrency, 1, 0 );
      this.tableLayoutPanel1.Controls.Add( this.LDecimal, 1, 1 );
      this.tableLayoutPanel1.Controls.Add( this.CurrencyText, 2, 0 );
      this.tableLayoutPanel1.Controls.Add( this.Digits, 2, 1 );
      this.tableLayoutPanel1.Controls.Add( this.ListBox1, 0, 0 );
      this.tableLayoutPanel1.Controls.Add( this.LExponent, 1, 2 );
      this.tableLayoutPanel1.Controls.Add( this.ExponentBox, 2, 2 );
      this.tableLayoutPanel1.Location = new System.Drawing.Point( 3, 3 );
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 4;
      this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
      this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
      this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
      this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle() );
      this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 20F ) );
      this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 20F ) );
      this.tableLayoutPanel1.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 20F ) );
      this.tableLayoutPanel1.Size = new System.Drawing.Size( 307, 101 );
      this.tableLayoutPanel1.TabIndex = 1;
      // 
      // LCurrency
      // 
      this.LCurrency.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom )
            | System.Windows.Forms.AnchorStyles.Left ) ) );
      this.LCurrency.AutoSize = true;
      this.LCurrency.Location = new System.Drawing.Point( 103, 3 );
      this.LCurrency.Margin = new System.Windows.Forms.Padding( 3 );
      this.LCurrency.Name = "LCurrency";
      this.LCurrency.Size = new System.Drawing.Size( 51, 16 );
      this.LCurrency.TabIndex = 0;
      this.LCurrency.Text = "Währung";
      this.LCurrency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // LDecimal
      // 
      this.LDecimal.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom )
            | System.Windows.Forms.AnchorStyles.Left ) ) );
      this.LDecimal.AutoSize = true;
      this.LDecimal.Location = new System.Drawing.Point( 103, 25 );
      this.LDecimal.Margin = new System.Windows.Forms.Padding( 3 );
      this.LDecimal.Name = "LDecimal";
      this.LDecimal.Size = new System.Drawing.Size( 74, 16 );
      this.LDecimal.TabIndex = 1;
      this.LDecimal.Text = "Dezimalstellen";
      this.LDecimal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // CurrencyText
      // 
      this.CurrencyText.Location = new System.Drawing.Point( 183, 1 );
      this.CurrencyText.Margin = new System.Windows.Forms.Padding( 3, 1, 3, 1 );
      this.CurrencyText.Name = "CurrencyText";
      this.CurrencyText.Size = new System.Drawing.Size( 54, 20 );
      this.CurrencyText.TabIndex = 2;
      this.CurrencyText.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // Digits
      // 
      this.Digits.ErrorProvider = null;
      this.Digits.Location = new System.Drawing.Point( 183, 23 );
      this.Digits.Margin = new System.Windows.Forms.Padding( 3, 1, 3, 1 );
      this.Digits.MaxValue = 2147483647;
      this.Digits.MinValue = -2147483648;
      this.Digits.Name = "Digits";
      this.Digits.Size = new System.Drawing.Size( 54, 20 );
      this.Digits.TabIndex = 3;
      this.Digits.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // ListBox1
      // 
      this.ListBox1.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom )
            | System.Windows.Forms.AnchorStyles.Left )
            | System.Windows.Forms.AnchorStyles.Right ) ) );
      this.ListBox1.FormattingEnabled = true;
      this.ListBox1.Location = new System.Drawing.Point( 3, 3 );
      this.ListBox1.Name = "ListBox1";
      this.tableLayoutPanel1.SetRowSpan( this.ListBox1, 4 );
      this.ListBox1.Size = new System.Drawing.Size( 94, 95 );
      this.ListBox1.TabIndex = 8;
      // 
      // LExponent
      // 
      this.LExponent.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom )
            | System.Windows.Forms.AnchorStyles.Left ) ) );
      this.LExponent.AutoSize = true;
      this.LExponent.Location = new System.Drawing.Point( 103, 47 );
      this.LExponent.Margin = new System.Windows.Forms.Padding( 3 );
      this.LExponent.Name = "LExponent";
      this.LExponent.Size = new System.Drawing.Size( 52, 21 );
      this.LExponent.TabIndex = 4;
      this.LExponent.Text = "Exponent";
      this.LExponent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // ExponentBox
      // 
      this.ExponentBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.ExponentBox.FormattingEnabled = true;
      this.ExponentBox.Items.AddRange( new object[] {
            "ohne",
            "(T)ausend",
            "(M)illionen"} );
      this.ExponentBox.Location = new System.Drawing.Point( 183, 47 );
      this.ExponentBox.Name = "ExponentBox";
      this.ExponentBox.Size = new System.Drawing.Size( 121, 21 );
      this.ExponentBox.TabIndex = 5;
      // 
      // NumberFormatPage
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.AutoSize = true;
      this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.Controls.Add( this.tableLayoutPanel1 );
      this.Name = "NumberFormatPage";
      this.Size = new System.Drawing.Size( 313, 107 );
      this.tableLayoutPanel1.ResumeLayout( false );
      this.tableLayoutPanel1.PerformLayout();
      this.ResumeLayout( false );
      this.PerformLayout();

    }

    #endregion
    private System.Windows.Forms.TextBox CurrencyText;
    private Evdavik.BaseCtrl.IntBox Digits;
    private System.Windows.Forms.ComboBox ExponentBox;
    private System.Windows.Forms.Label LCurrency;
    private System.Windows.Forms.Label LDecimal;
    private System.Windows.Forms.Label LExponent;
    internal System.Windows.Forms.ListBox ListBox1;
    private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
  }
}
