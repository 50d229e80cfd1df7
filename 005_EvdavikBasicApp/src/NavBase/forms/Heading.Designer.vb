Imports Evdavik.BasicApp
Namespace Global.NavBase.forms

    Partial Class Heading
        Inherits System.Windows.Forms.UserControl

        'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Wird vom Windows Form-Designer benötigt.
        Private components As System.ComponentModel.IContainer

        Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
        Friend WithEvents HomeBox As PictureBox
        Friend WithEvents Strip As Evdavik.BasicApp.HeaderStrip
        Friend WithEvents PathControl1 As PathControl
        Friend WithEvents hinweistext As Label

        'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            hinweistext = New Label()
            TableLayoutPanel1 = New TableLayoutPanel()
            Strip = New Evdavik.BasicApp.HeaderStrip()
            HomeBox = New PictureBox()
            PathControl1 = New PathControl()
            TableLayoutPanel1.SuspendLayout()
            CType(HomeBox, System.ComponentModel.ISupportInitialize).BeginInit()
            SuspendLayout()
            ' 
            ' hinweistext
            ' 
            hinweistext.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            hinweistext.AutoSize = True
            hinweistext.BackColor = Color.Lavender
            hinweistext.Font = New Font("Arial", 9.0F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
            hinweistext.Location = New Point(105, 65)
            hinweistext.Margin = New Padding(5)
            hinweistext.Name = "hinweistext"
            hinweistext.Size = New Size(240, 15)
            hinweistext.TabIndex = 9
            hinweistext.UseMnemonic = False
            ' 
            ' TableLayoutPanel1
            ' 
            TableLayoutPanel1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            TableLayoutPanel1.AutoSize = True
            TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            TableLayoutPanel1.BackColor = Color.Transparent
            TableLayoutPanel1.ColumnCount = 2
            TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle())
            TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            TableLayoutPanel1.Controls.Add(hinweistext, 1, 2)
            TableLayoutPanel1.Controls.Add(Strip, 1, 1)
            TableLayoutPanel1.Controls.Add(HomeBox, 0, 1)
            TableLayoutPanel1.Controls.Add(PathControl1, 1, 0)
            TableLayoutPanel1.Location = New Point(0, 0)
            TableLayoutPanel1.Margin = New Padding(0)
            TableLayoutPanel1.Name = "TableLayoutPanel1"
            TableLayoutPanel1.RowCount = 3
            TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0F))
            TableLayoutPanel1.RowStyles.Add(New RowStyle())
            TableLayoutPanel1.RowStyles.Add(New RowStyle())
            TableLayoutPanel1.Size = New Size(350, 85)
            TableLayoutPanel1.TabIndex = 10
            ' 
            ' Strip
            ' 
            Strip.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Strip.BackColor = SystemColors.Info
            Strip.Location = New Point(100, 20)
            Strip.Margin = New Padding(0)
            Strip.MinimumSize = New Size(40, 40)
            Strip.Name = "Strip"
            Strip.Size = New Size(250, 40)
            Strip.TabIndex = 10
            ' 
            ' HomeBox
            ' 
            HomeBox.Location = New Point(0, 20)
            HomeBox.Margin = New Padding(0)
            HomeBox.Name = "HomeBox"
            TableLayoutPanel1.SetRowSpan(HomeBox, 2)
            HomeBox.Size = New Size(100, 65)
            HomeBox.SizeMode = PictureBoxSizeMode.AutoSize
            HomeBox.TabIndex = 0
            HomeBox.TabStop = False
            ' 
            ' PathControl1
            ' 
            PathControl1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            PathControl1.Location = New Point(100, 0)
            PathControl1.Margin = New Padding(0)
            PathControl1.Name = "PathControl1"
            PathControl1.Padding = New Padding(3)
            PathControl1.Size = New Size(250, 20)
            PathControl1.TabIndex = 11
            ' 
            ' Heading
            ' 
            AutoSize = True
            AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Controls.Add(TableLayoutPanel1)
            Margin = New Padding(0, 0, 0, 3)
            Name = "Heading"
            Size = New Size(350, 85)
            TableLayoutPanel1.ResumeLayout(False)
            TableLayoutPanel1.PerformLayout()
            CType(HomeBox, System.ComponentModel.ISupportInitialize).EndInit()
            ResumeLayout(False)
            PerformLayout()
        End Sub

    End Class
End Namespace
