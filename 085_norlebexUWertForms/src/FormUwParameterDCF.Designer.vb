Imports uw = norlebex.UWert

Partial Class FormUwParameterDCF
    Inherits Evdavik.BaseCtrl.BaseControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents SEQ As FormSEQ

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.BoxVariation = New norlebex.UWert.Forms.BoxVariationskoeffizient()
        Me.BoxSimulation1 = New norlebex.UWert.Forms.BoxSimulation()
        Me.WACC = New norlebex.UWert.Forms.BoxWACC()
        Me.SEQ = New norlebex.UWert.Forms.FormSEQ()
        Me.BoxRisikoprofil1 = New norlebex.UWert.Forms.BoxRisikoprofil()
        Me.BoxNBV = New norlebex.UWert.Forms.BoxNBV()
        Me.BoxWachstum1 = New norlebex.UWert.Forms.BoxWachstum()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.BoxVariation, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxSimulation1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.WACC, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.SEQ, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxRisikoprofil1, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxNBV, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxWachstum1, 0, 6)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(779, 1014)
        Me.TableLayoutPanel1.TabIndex = 10
        '
        'BoxVariation
        '
        Me.BoxVariation.BackColor = System.Drawing.Color.Transparent
        Me.BoxVariation.Location = New System.Drawing.Point(6, 852)
        Me.BoxVariation.Margin = New System.Windows.Forms.Padding(6)
        Me.BoxVariation.Name = "BoxVariation"
        Me.BoxVariation.Padding = New System.Windows.Forms.Padding(3)
        Me.BoxVariation.Size = New System.Drawing.Size(425, 156)
        Me.BoxVariation.TabIndex = 12
        '
        'BoxSimulation1
        '
        Me.BoxSimulation1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BoxSimulation1.AutoSize = True
        Me.BoxSimulation1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BoxSimulation1.Location = New System.Drawing.Point(6, 6)
        Me.BoxSimulation1.Margin = New System.Windows.Forms.Padding(6)
        Me.BoxSimulation1.Name = "BoxSimulation1"
        Me.BoxSimulation1.Size = New System.Drawing.Size(767, 167)
        Me.BoxSimulation1.TabIndex = 10
        '
        'WACC
        '
        Me.WACC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WACC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.WACC.BackColor = System.Drawing.Color.Transparent
        Me.WACC.Location = New System.Drawing.Point(6, 185)
        Me.WACC.Margin = New System.Windows.Forms.Padding(6)
        Me.WACC.Name = "WACC"
        Me.WACC.Size = New System.Drawing.Size(767, 266)
        Me.WACC.TabIndex = 2
        '
        'SEQ
        '
        Me.SEQ.BackColor = System.Drawing.Color.Transparent
        Me.SEQ.Location = New System.Drawing.Point(3, 732)
        Me.SEQ.Name = "SEQ"
        Me.SEQ.Padding = New System.Windows.Forms.Padding(3)
        Me.SEQ.Size = New System.Drawing.Size(428, 111)
        Me.SEQ.TabIndex = 3
        '
        'BoxRisikoprofil1
        '
        Me.BoxRisikoprofil1.Location = New System.Drawing.Point(6, 563)
        Me.BoxRisikoprofil1.Margin = New System.Windows.Forms.Padding(6)
        Me.BoxRisikoprofil1.Name = "BoxRisikoprofil1"
        Me.BoxRisikoprofil1.Size = New System.Drawing.Size(428, 160)
        Me.BoxRisikoprofil1.TabIndex = 11
        '
        'BoxNBV
        '
        Me.BoxNBV.AutoSize = True
        Me.BoxNBV.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BoxNBV.Location = New System.Drawing.Point(6, 463)
        Me.BoxNBV.Margin = New System.Windows.Forms.Padding(6)
        Me.BoxNBV.Name = "BoxNBV"
        Me.BoxNBV.Size = New System.Drawing.Size(378, 88)
        Me.BoxNBV.TabIndex = 13
        '
        'BoxWachstum1
        '
        Me.BoxWachstum1.Margin = New System.Windows.Forms.Padding(6)
        Me.BoxWachstum1.Name = "BoxWachstum1"
        Me.BoxWachstum1.TabIndex = 14
        '
        'FormUwParameterDCF
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "FormUwParameterDCF"
        Me.Size = New System.Drawing.Size(1302, 1038)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents WACC As norlebex.UWert.Forms.BoxWACC
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents BoxRisikoprofil1 As BoxRisikoprofil
    Friend WithEvents BoxVariation As BoxVariationskoeffizient
    Friend WithEvents BoxNBV As BoxNBV
    Friend WithEvents BoxSimulation1 As BoxSimulation
    Friend WithEvents BoxWachstum1 As BoxWachstum
End Class
