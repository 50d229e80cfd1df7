' Shows the running version beside the version data in a ProductInfoResponse, with download size,
' release date and changelog, and offers a download. The constructor fills the fields and
' localized captions. Download_Click ensures an "Update" folder next to the executable, runs a
' DownloadForm into it and closes with OK or Cancel from that form's result. Callers then read
' FileName for the target path.
Imports System.IO

Public Class FormVersion

  Protected m_url As String
  Protected m_filename As String
  Public ReadOnly Property FileName() As String
    Get
      Return m_filename
    End Get
  End Property

  Public Sub New(ByVal p As ProductInfoResponse)
    MyBase.New()

    'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()

    'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent hinzu
    Current.Text = Application.ProductVersion
    DownloadVersion.Text = p.productversion.ToString
    If p.downloadsize > 0 Then
      ' downloadsize is in bytes, so 3072 shows as "3 KBytes"; zero or less leaves the field
      ' blank.
      DownloadSize.Text = String.Format("{0:0} KBytes", p.downloadsize / 1024)
    Else : DownloadSize.Text = String.Empty
    End If
    m_url = p.downloadurl
    ' A default date with zero ticks counts as no date.
    If p.releasedate.Ticks > 0 Then
      ReleaseDate.Text = p.releasedate.ToShortDateString
    Else : ReleaseDate.Text = String.Empty
    End If
    Changelog.Text = p.message & vbCrLf & p.changelog
    ' Without a URL there is nothing to fetch, so the button stays disabled.
    Download.Enabled = m_url <> ""
    Dim LT As New StringTable
    Text = LT("VersionCheck")
    LYourVersion.Text = LT("YourVersion")
    LInternetVersion.Text = LT("InternetVersion")
    LGroesse.Text = LT("Size")
    LDate.Text = LT("Date")
    Download.Text = LT("Download")
    Ende.Text = LT("Close")
  End Sub

  Private Sub Ende_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ende.Click
    Me.DialogResult = DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub Download_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Download.Click
    Dim p As String = Path.GetDirectoryName(Application.ExecutablePath)
    Dim dir As New DirectoryInfo(Path.Combine(p, "Update"))
    If Not dir.Exists Then
      Dim pd As DirectoryInfo = New DirectoryInfo(p)
      dir = pd.CreateSubdirectory("Update")
    End If

    Dim DLFrm As New Evdavik.Diagnostic.DownloadForm
    DLFrm.url = m_url
    ' The local file takes the last segment of the URL as its name.
    m_filename = Path.Combine(dir.FullName, Path.GetFileName(m_url))
    DLFrm.filename = New FileInfo(m_filename)
    If DLFrm.ShowDialog = DialogResult.OK Then
      Me.DialogResult = DialogResult.OK
    Else
      Me.DialogResult = DialogResult.Cancel
    End If
    ' This is read back whatever the dialog result, so FileName is set even after a cancelled
    ' download.
    m_filename = DLFrm.filename.FullName
    DLFrm.Dispose()
    Me.Close()
  End Sub

End Class
