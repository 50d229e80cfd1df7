<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUWDarstellung
    Inherits System.Windows.Forms.UserControl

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
        Me.BoxDarstellung1 = New norlebex.UWert.Forms.BoxDarstellung()
        Me.BoxRisikoRendite1 = New norlebex.UWert.Forms.BoxRisikoRendite()
        Me.SuspendLayout()
        '
        'BoxDarstellung1
        '
        Me.BoxDarstellung1.Location = New System.Drawing.Point(3, 3)
        Me.BoxDarstellung1.Name = "BoxDarstellung1"
        Me.BoxDarstellung1.Size = New System.Drawing.Size(360, 128)
        Me.BoxDarstellung1.TabIndex = 0
        '
        'BoxRisikoRendite1
        '
        Me.BoxRisikoRendite1.Location = New System.Drawing.Point(3, 137)
        Me.BoxRisikoRendite1.Name = "BoxRisikoRendite1"
        Me.BoxRisikoRendite1.Size = New System.Drawing.Size(360, 90)
        Me.BoxRisikoRendite1.TabIndex = 1
        '
        'FormUWDarstellung
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.BoxRisikoRendite1)
        Me.Controls.Add(Me.BoxDarstellung1)
        Me.Name = "FormUWDarstellung"
        Me.Size = New System.Drawing.Size(372, 238)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BoxDarstellung1 As norlebex.UWert.Forms.BoxDarstellung
    Friend WithEvents BoxRisikoRendite1 As norlebex.UWert.Forms.BoxRisikoRendite

End Class
