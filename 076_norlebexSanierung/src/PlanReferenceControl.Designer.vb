Imports Evdavik.BaseCtrl

Partial Class PlanReferenceControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents Normal As System.Windows.Forms.Label
    Public WithEvents Maximum As System.Windows.Forms.Label
    Public WithEvents Minimum As System.Windows.Forms.Label
    Public WithEvents Erwartungswert As System.Windows.Forms.Label
    Public WithEvents Risiko As System.Windows.Forms.Label
    Public WithEvents unsicher As System.Windows.Forms.Label
    Public WithEvents sicher As System.Windows.Forms.Label
    Friend WithEvents UnsafeDisabled As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Normal = New System.Windows.Forms.Label
        Me.Maximum = New System.Windows.Forms.Label
        Me.Minimum = New System.Windows.Forms.Label
        Me.Erwartungswert = New System.Windows.Forms.Label
        Me.Risiko = New System.Windows.Forms.Label
        Me.unsicher = New System.Windows.Forms.Label
        Me.sicher = New System.Windows.Forms.Label
        Me.UnsafeDisabled = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'Normal
        '
        Me.Normal.BackColor = System.Drawing.Color.SteelBlue
        Me.Normal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Normal.ForeColor = System.Drawing.Color.White
        Me.Normal.Location = New System.Drawing.Point(372, 28)
        Me.Normal.Name = "Normal"
        Me.Normal.Size = New System.Drawing.Size(80, 23)
        Me.Normal.TabIndex = 49
        Me.Normal.Text = "Norm"
        Me.Normal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Maximum
        '
        Me.Maximum.BackColor = System.Drawing.Color.SteelBlue
        Me.Maximum.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Maximum.ForeColor = System.Drawing.Color.White
        Me.Maximum.Location = New System.Drawing.Point(458, 28)
        Me.Maximum.Name = "Maximum"
        Me.Maximum.Size = New System.Drawing.Size(80, 23)
        Me.Maximum.TabIndex = 48
        Me.Maximum.Text = "Maximum"
        Me.Maximum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Minimum
        '
        Me.Minimum.BackColor = System.Drawing.Color.SteelBlue
        Me.Minimum.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Minimum.ForeColor = System.Drawing.Color.White
        Me.Minimum.Location = New System.Drawing.Point(286, 28)
        Me.Minimum.Name = "Minimum"
        Me.Minimum.Size = New System.Drawing.Size(80, 23)
        Me.Minimum.TabIndex = 47
        Me.Minimum.Text = "Minimum"
        Me.Minimum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Erwartungswert
        '
        Me.Erwartungswert.BackColor = System.Drawing.Color.SteelBlue
        Me.Erwartungswert.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Erwartungswert.ForeColor = System.Drawing.Color.White
        Me.Erwartungswert.Location = New System.Drawing.Point(544, 0)
        Me.Erwartungswert.Name = "Erwartungswert"
        Me.Erwartungswert.Size = New System.Drawing.Size(86, 52)
        Me.Erwartungswert.TabIndex = 50
        Me.Erwartungswert.Text = "Erwartungs- wert"
        Me.Erwartungswert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Risiko
        '
        Me.Risiko.BackColor = System.Drawing.Color.SteelBlue
        Me.Risiko.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Risiko.ForeColor = System.Drawing.Color.White
        Me.Risiko.Location = New System.Drawing.Point(636, 0)
        Me.Risiko.Name = "Risiko"
        Me.Risiko.Size = New System.Drawing.Size(86, 52)
        Me.Risiko.TabIndex = 51
        Me.Risiko.Text = "Planungs- unsicherheit"
        Me.Risiko.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'unsicher
        '
        Me.unsicher.BackColor = System.Drawing.Color.SteelBlue
        Me.unsicher.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.unsicher.ForeColor = System.Drawing.Color.White
        Me.unsicher.Location = New System.Drawing.Point(286, 0)
        Me.unsicher.Name = "unsicher"
        Me.unsicher.Size = New System.Drawing.Size(252, 23)
        Me.unsicher.TabIndex = 52
        Me.unsicher.Text = "Unsicherheit durch Maßnahmen"
        Me.unsicher.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'sicher
        '
        Me.sicher.BackColor = System.Drawing.Color.SteelBlue
        Me.sicher.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sicher.ForeColor = System.Drawing.Color.White
        Me.sicher.Location = New System.Drawing.Point(196, 0)
        Me.sicher.Name = "sicher"
        Me.sicher.Size = New System.Drawing.Size(86, 52)
        Me.sicher.TabIndex = 53
        Me.sicher.Text = "geplante Maßnahmem"
        Me.sicher.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UnsafeDisabled
        '
        Me.UnsafeDisabled.Location = New System.Drawing.Point(286, 52)
        Me.UnsafeDisabled.Name = "UnsafeDisabled"
        Me.UnsafeDisabled.Size = New System.Drawing.Size(252, 16)
        Me.UnsafeDisabled.TabIndex = 54
        Me.UnsafeDisabled.Text = "Unsicherheit nicht verwenden"
        '
        'PlanReferenceControl
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.UnsafeDisabled, Me.sicher, Me.unsicher, Me.Risiko, Me.Erwartungswert, Me.Normal, Me.Maximum, Me.Minimum})
        Me.Name = "PlanReferenceControl"
        Me.Size = New System.Drawing.Size(730, 70)
        Me.ResumeLayout(False)

    End Sub

End Class
