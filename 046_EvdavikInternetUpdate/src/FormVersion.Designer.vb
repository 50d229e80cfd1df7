Partial Public Class FormVersion
  Inherits System.Windows.Forms.Form

  'Form überschreibt Dispose, um die Komponentenliste zu bereinigen.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Erforderlich für den Windows Form-Designer
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.

  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents Panel2 As System.Windows.Forms.Panel
  Friend WithEvents Download As System.Windows.Forms.Button
  Friend WithEvents Ende As System.Windows.Forms.Button
  Friend WithEvents Current As System.Windows.Forms.Label
  Friend WithEvents DownloadVersion As System.Windows.Forms.Label
  Friend WithEvents DownloadSize As System.Windows.Forms.Label
  Friend WithEvents ReleaseDate As System.Windows.Forms.Label
  Friend WithEvents Changelog As System.Windows.Forms.TextBox
  Friend WithEvents LGroesse As System.Windows.Forms.Label
  Friend WithEvents LDate As System.Windows.Forms.Label
  Friend WithEvents LYourVersion As System.Windows.Forms.Label
  Friend WithEvents LInternetVersion As System.Windows.Forms.Label

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Current = New System.Windows.Forms.Label()
    Me.LYourVersion = New System.Windows.Forms.Label()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.LGroesse = New System.Windows.Forms.Label()
    Me.ReleaseDate = New System.Windows.Forms.Label()
    Me.DownloadSize = New System.Windows.Forms.Label()
    Me.DownloadVersion = New System.Windows.Forms.Label()
    Me.LInternetVersion = New System.Windows.Forms.Label()
    Me.LDate = New System.Windows.Forms.Label()
    Me.Download = New System.Windows.Forms.Button()
    Me.Ende = New System.Windows.Forms.Button()
    Me.Changelog = New System.Windows.Forms.TextBox()
    Me.Panel1.SuspendLayout()
    Me.Panel2.SuspendLayout()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Current, Me.LYourVersion})
    Me.Panel1.Location = New System.Drawing.Point(6, 10)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(200, 96)
    Me.Panel1.TabIndex = 0
    '
    'Current
    '
    Me.Current.Location = New System.Drawing.Point(24, 26)
    Me.Current.Name = "Current"
    Me.Current.Size = New System.Drawing.Size(140, 16)
    Me.Current.TabIndex = 1
    Me.Current.Text = "Current"
    '
    'LYourVersion
    '
    Me.LYourVersion.Location = New System.Drawing.Point(6, 6)
    Me.LYourVersion.Name = "LYourVersion"
    Me.LYourVersion.Size = New System.Drawing.Size(168, 14)
    Me.LYourVersion.TabIndex = 0
    Me.LYourVersion.Text = "Ihre Version"
    '
    'Panel2
    '
    Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.LGroesse, Me.ReleaseDate, Me.DownloadSize, Me.DownloadVersion, Me.LInternetVersion, Me.LDate})
    Me.Panel2.Location = New System.Drawing.Point(210, 10)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(200, 96)
    Me.Panel2.TabIndex = 1
    '
    'LGroesse
    '
    Me.LGroesse.Location = New System.Drawing.Point(8, 50)
    Me.LGroesse.Name = "LGroesse"
    Me.LGroesse.Size = New System.Drawing.Size(38, 16)
    Me.LGroesse.TabIndex = 4
    Me.LGroesse.Text = "Größe"
    '
    'ReleaseDate
    '
    Me.ReleaseDate.Location = New System.Drawing.Point(54, 72)
    Me.ReleaseDate.Name = "ReleaseDate"
    Me.ReleaseDate.Size = New System.Drawing.Size(110, 17)
    Me.ReleaseDate.TabIndex = 3
    Me.ReleaseDate.Text = "ReleaseDate"
    '
    'DownloadSize
    '
    Me.DownloadSize.Location = New System.Drawing.Point(54, 50)
    Me.DownloadSize.Name = "DownloadSize"
    Me.DownloadSize.Size = New System.Drawing.Size(110, 18)
    Me.DownloadSize.TabIndex = 2
    Me.DownloadSize.Text = "DownloadSize"
    '
    'DownloadVersion
    '
    Me.DownloadVersion.Location = New System.Drawing.Point(42, 28)
    Me.DownloadVersion.Name = "DownloadVersion"
    Me.DownloadVersion.Size = New System.Drawing.Size(136, 18)
    Me.DownloadVersion.TabIndex = 1
    Me.DownloadVersion.Text = "DownloadVersion"
    '
    'LInternetVersion
    '
    Me.LInternetVersion.Location = New System.Drawing.Point(6, 8)
    Me.LInternetVersion.Name = "LInternetVersion"
    Me.LInternetVersion.Size = New System.Drawing.Size(172, 18)
    Me.LInternetVersion.TabIndex = 0
    Me.LInternetVersion.Text = "Version im Internet"
    '
    'LDate
    '
    Me.LDate.Location = New System.Drawing.Point(8, 72)
    Me.LDate.Name = "LDate"
    Me.LDate.Size = New System.Drawing.Size(42, 16)
    Me.LDate.TabIndex = 5
    Me.LDate.Text = "Datum"
    '
    'Download
    '
    Me.Download.Enabled = False
    Me.Download.Location = New System.Drawing.Point(336, 274)
    Me.Download.Name = "Download"
    Me.Download.TabIndex = 2
    Me.Download.Text = "Download"
    '
    'Ende
    '
    Me.Ende.Location = New System.Drawing.Point(8, 274)
    Me.Ende.Name = "Ende"
    Me.Ende.TabIndex = 3
    Me.Ende.Text = "Beenden"
    '
    'Changelog
    '
    Me.Changelog.Location = New System.Drawing.Point(8, 116)
    Me.Changelog.Multiline = True
    Me.Changelog.Name = "Changelog"
    Me.Changelog.ReadOnly = True
    Me.Changelog.Size = New System.Drawing.Size(402, 142)
    Me.Changelog.TabIndex = 4
    Me.Changelog.Text = ""
    '
    'FormVersion
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(420, 309)
    Me.ControlBox = False
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Changelog, Me.Ende, Me.Download, Me.Panel2, Me.Panel1})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Name = "FormVersion"
    Me.Text = "Versionsüberprüfung"
    Me.Panel1.ResumeLayout(False)
    Me.Panel2.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
