Partial Class FormMassnahmeSimulation
    Inherits Evdavik.BaseCtrl.BaseControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents table As Evdavik.Elements.Table.HeadedTable
    Friend WithEvents toolbar As Evdavik.Elements.Table.TableTools

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.table = New Evdavik.Elements.Table.HeadedTable()
        Me.toolbar = New Evdavik.Elements.Table.TableTools()
        Me.SuspendLayout()
        '
        'table
        '
        Me.table.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.table.Location = New System.Drawing.Point(64, 8)
        Me.table.matrix = Nothing
        Me.table.Name = "table"
        Me.table.Size = New System.Drawing.Size(350, 312)
        Me.table.TabIndex = 0
        Me.table.title = ""
        '
        'toolbar
        '
        Me.toolbar.ButtonSize = New System.Drawing.Size(22, 22)
        Me.toolbar.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.toolbar.Dock = System.Windows.Forms.DockStyle.None
        Me.toolbar.DropDownArrows = True
        Me.toolbar.Location = New System.Drawing.Point(16, 8)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.ShowToolTips = True
        Me.toolbar.Size = New System.Drawing.Size(29, 171)
        Me.toolbar.TabIndex = 2
        '
        'FormMitarbeiter
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.toolbar, Me.table})
        Me.Name = "FormMitarbeiter"
        Me.Size = New System.Drawing.Size(424, 328)
        Me.ResumeLayout(False)

    End Sub

End Class
