<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUWMultiplikator
    Inherits Evdavik.BaseCtrl.BaseControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.BoxPreisschaetzung1 = New norlebex.UWert.Forms.BoxPreisschaetzung()
        Me.BoxMultiplikator1 = New norlebex.UWert.Forms.BoxMultiplikator()
        Me.BoxPersoenlicheSteuer1 = New norlebex.UWert.Forms.BoxPersoenlicheSteuer()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.BoxPreisschaetzung1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxMultiplikator1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxPersoenlicheSteuer1, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(434, 705)
        Me.TableLayoutPanel1.TabIndex = 11
        '
        'BoxPreisschaetzung1
        '
        Me.BoxPreisschaetzung1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BoxPreisschaetzung1.AutoSize = True
        Me.BoxPreisschaetzung1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BoxPreisschaetzung1.Location = New System.Drawing.Point(3, 3)
        Me.BoxPreisschaetzung1.Name = "BoxPreisschaetzung1"
        Me.BoxPreisschaetzung1.Size = New System.Drawing.Size(428, 267)
        Me.BoxPreisschaetzung1.TabIndex = 12
        '
        'BoxMultiplikator1
        '
        Me.BoxMultiplikator1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BoxMultiplikator1.AutoSize = True
        Me.BoxMultiplikator1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BoxMultiplikator1.Location = New System.Drawing.Point(3, 476)
        Me.BoxMultiplikator1.Name = "BoxMultiplikator1"
        Me.BoxMultiplikator1.Size = New System.Drawing.Size(428, 226)
        Me.BoxMultiplikator1.TabIndex = 13
        '
        'BoxPersoenlicheSteuer1
        '
        Me.BoxPersoenlicheSteuer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BoxPersoenlicheSteuer1.AutoSize = True
        Me.BoxPersoenlicheSteuer1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BoxPersoenlicheSteuer1.Location = New System.Drawing.Point(3, 276)
        Me.BoxPersoenlicheSteuer1.Name = "BoxPersoenlicheSteuer1"
        Me.BoxPersoenlicheSteuer1.Size = New System.Drawing.Size(428, 194)
        Me.BoxPersoenlicheSteuer1.TabIndex = 14
        '
        'FormUWMultiplikator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "FormUWMultiplikator"
        Me.Size = New System.Drawing.Size(413, 575)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BoxPreisschaetzung1 As norlebex.UWert.Forms.BoxPreisschaetzung
    Friend WithEvents BoxMultiplikator1 As norlebex.UWert.Forms.BoxMultiplikator
    Friend WithEvents BoxPersoenlicheSteuer1 As norlebex.UWert.Forms.BoxPersoenlicheSteuer

End Class
