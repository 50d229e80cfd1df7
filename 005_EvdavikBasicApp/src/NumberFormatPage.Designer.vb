<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NumberFormatPage
	Inherits System.Windows.Forms.UserControl

	'UserControl1 überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		tableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		LCurrency = New System.Windows.Forms.Label()
		LDecimal = New System.Windows.Forms.Label()
		CurrencyText = New System.Windows.Forms.TextBox()
		Digits = New BaseCtrl.IntBox()
		ListBox1 = New System.Windows.Forms.ListBox()
		LExponent = New System.Windows.Forms.Label()
		ExponentBox = New System.Windows.Forms.ComboBox()
		tableLayoutPanel1.SuspendLayout()
		SuspendLayout()
		' 
		' tableLayoutPanel1
		' 
		tableLayoutPanel1.AutoSize = True
		tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		tableLayoutPanel1.ColumnCount = 3
		tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F))
		tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		tableLayoutPanel1.Controls.Add(LCurrency, 1, 0)
		tableLayoutPanel1.Controls.Add(LDecimal, 1, 1)
		tableLayoutPanel1.Controls.Add(CurrencyText, 2, 0)
		tableLayoutPanel1.Controls.Add(Digits, 2, 1)
		tableLayoutPanel1.Controls.Add(ListBox1, 0, 0)
		tableLayoutPanel1.Controls.Add(LExponent, 1, 2)
		tableLayoutPanel1.Controls.Add(ExponentBox, 2, 2)
		tableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
		tableLayoutPanel1.Name = "tableLayoutPanel1"
		tableLayoutPanel1.RowCount = 4
		tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F))
		tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F))
		tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F))
		tableLayoutPanel1.Size = New System.Drawing.Size(307, 101)
		tableLayoutPanel1.TabIndex = 1
		' 
		' LCurrency
		' 
		LCurrency.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
		LCurrency.AutoSize = True
		LCurrency.Location = New System.Drawing.Point(103, 3)
		LCurrency.Margin = New System.Windows.Forms.Padding(3)
		LCurrency.Name = "LCurrency"
		LCurrency.Size = New System.Drawing.Size(51, 16)
		LCurrency.TabIndex = 0
		LCurrency.Text = "Währung"
		LCurrency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		' 
		' LDecimal
		' 
		LDecimal.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
		LDecimal.AutoSize = True
		LDecimal.Location = New System.Drawing.Point(103, 25)
		LDecimal.Margin = New System.Windows.Forms.Padding(3)
		LDecimal.Name = "LDecimal"
		LDecimal.Size = New System.Drawing.Size(74, 16)
		LDecimal.TabIndex = 1
		LDecimal.Text = "Dezimalstellen"
		LDecimal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		' 
		' CurrencyText
		' 
		CurrencyText.Location = New System.Drawing.Point(183, 1)
		CurrencyText.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
		CurrencyText.Name = "CurrencyText"
		CurrencyText.Size = New System.Drawing.Size(54, 20)
		CurrencyText.TabIndex = 2
		CurrencyText.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		' 
		' Digits
		' 
		Digits.ErrorProvider = Nothing
		Digits.Location = New System.Drawing.Point(183, 23)
		Digits.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
		Digits.MaxValue = Integer.MaxValue
		Digits.MinValue = Integer.MinValue
		Digits.Name = "Digits"
		Digits.Size = New System.Drawing.Size(54, 20)
		Digits.TabIndex = 3
		Digits.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		' 
		' ListBox1
		' 
		ListBox1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
		ListBox1.FormattingEnabled = True
		ListBox1.Location = New System.Drawing.Point(3, 3)
		ListBox1.Name = "ListBox1"
		tableLayoutPanel1.SetRowSpan(ListBox1, 4)
		ListBox1.Size = New System.Drawing.Size(94, 95)
		ListBox1.TabIndex = 8
		' 
		' LExponent
		' 
		LExponent.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
		LExponent.AutoSize = True
		LExponent.Location = New System.Drawing.Point(103, 47)
		LExponent.Margin = New System.Windows.Forms.Padding(3)
		LExponent.Name = "LExponent"
		LExponent.Size = New System.Drawing.Size(52, 21)
		LExponent.TabIndex = 4
		LExponent.Text = "Exponent"
		LExponent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		' 
		' ExponentBox
		' 
		ExponentBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		ExponentBox.FormattingEnabled = True
		ExponentBox.Items.AddRange(New Object() {"ohne", "(T)ausend", "(M)illionen"})
		ExponentBox.Location = New System.Drawing.Point(183, 47)
		ExponentBox.Name = "ExponentBox"
		ExponentBox.Size = New System.Drawing.Size(121, 21)
		ExponentBox.TabIndex = 5
		' 
		' NumberFormatPage
		' 
		AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
		AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		AutoSize = True
		AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Controls.Add(tableLayoutPanel1)
		Name = "NumberFormatPage"
		Size = New System.Drawing.Size(313, 107)
		tableLayoutPanel1.ResumeLayout(False)
		tableLayoutPanel1.PerformLayout()
		ResumeLayout(False)
		PerformLayout()
	End Sub

	Private WithEvents tableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
	Private WithEvents LExponent As System.Windows.Forms.Label
	Private WithEvents LCurrency As System.Windows.Forms.Label
	Private WithEvents LDecimal As System.Windows.Forms.Label
	Private WithEvents CurrencyText As System.Windows.Forms.TextBox
	Private WithEvents Digits As BaseCtrl.IntBox
	Private WithEvents ExponentBox As System.Windows.Forms.ComboBox
	Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
End Class
