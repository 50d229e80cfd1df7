Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Evdavik.InternetUpdate

' 046: update check against the update-server stand-in (stubs/UpdateServer), as 079 RIKOCommands.CheckForUpdates_Click calls it.
Public Class EvdavikInternetUpdateTests
    ''' <summary>
    ''' Version holds the version shown in the version dialog, Other the title of any other dialog,
    ''' and Asked the number of calls to the callback passed to Run.
    ''' </summary>
    Private Class Seen
        Public Version As String, Other As String, Asked As Integer
    End Class

    ' Runs CheckForUpdate.Run on an STA thread; a timer clicks Download in the version dialog and closes any other dialog.
    Private Shared Function Check(ByVal sentVersion As String) As Seen
        ' Creates the zero-filled setup file that the server hands out, placed beside the test
        ' assembly.
        Dim dir = Path.GetDirectoryName(GetType(EvdavikInternetUpdateTests).Assembly.Location)
        Dim file = Path.Combine(dir, "riko-setup-9.msi")
        IO.File.WriteAllBytes(file, New Byte(4095) {})
        ' Binding to port 0 makes the system pick a free port. The listener is stopped again so
        ' the update server can bind to that same port.
        Dim l As New TcpListener(IPAddress.Loopback, 0) : l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        Dim seen As New Seen, failure As Exception = Nothing
        Using server As New UpdateServer.Server("http://localhost:" & port & "/", "9.0.0.0", file)
            server.Start()
            ' SURL is shared state, so the check is pointed at this server before the thread
            ' starts.
            CheckForUpdateService.SURL = server.Url & "CheckForUpdate/Check.asmx"
            Dim t As New Thread(
                Sub()
                    Try
                        Dim main As New Form, handled As New HashSet(Of Form)
                        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
                        AddHandler timer.Tick,
                            Sub()
                                For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                    ' The handled set ensures each visible dialog is acted on only
                                    ' once, even though the timer fires every 200 ms while the
                                    ' dialog is still open.
                                    If f Is main OrElse Not f.Visible OrElse Not handled.Add(f) Then Continue For
                                    If TypeOf f Is FormVersion Then
                                        seen.Version = f.Controls.Find("DownloadVersion", True)(0).Text
                                        CType(f.Controls.Find("Download", True)(0), Button).PerformClick()
                                    ElseIf Not TypeOf f Is Evdavik.Diagnostic.DownloadForm Then
                                        seen.Other = f.Text
                                        f.Close()
                                    End If
                                Next
                            End Sub
                        timer.Start()
                        Dim q As New ProductInfoQuery With {.productid = "RIKO", .productversion = New Versioninfo(sentVersion), .language = "German", .productlicense = New License()}
                        ' The callback counts how often Run asks and always answers False.
                        CheckForUpdate.Run(main, q, Function()
                                                        seen.Asked += 1
                                                        Return False
                                                    End Function)
                        timer.Stop()
                    Catch ex As Exception
                        failure = ex
                    End Try
                End Sub)
            ' The forms and the timer need a single-threaded apartment with a message loop, which
            ' Run provides on this thread.
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            ' If the thread does not finish within 60 seconds, a dialog was left open and the test
            ' fails instead of hanging.
            Assert.True(t.Join(60000), "update check hangs")
        End Using
        ' An exception on the worker thread would not fail the test by itself, so it is rethrown
        ' here.
        If failure IsNot Nothing Then Throw New Exception("update check failed", failure)
        Return seen
    End Function

    <Fact>
    Public Sub NewerVersionIsOfferedDownloadedAndAsksBeforeDiscarding()
        Dim seen = Check("1.2.0.0")
        Assert.Equal("9.0.0.0", seen.Version)
        ' For the newer version the callback is called exactly once.
        Assert.Equal(1, seen.Asked)
        Dim update = New DirectoryInfo(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Update"))
        ' The download must hold all 4096 bytes that the server offered.
        Assert.Equal(4096L, New FileInfo(Path.Combine(update.FullName, "riko-setup-9.msi")).Length)
        update.Delete(True) ' FormVersion downloads next to the test host
    End Sub

    <Fact>
    Public Sub UpToDateVersionOnlyGetsTheServerMessage()
        Dim seen = Check("9.0.0.0")
        ' Without a newer version no version dialog opens, only another dialog, and the callback
        ' is never called.
        Assert.Null(seen.Version)
        Assert.NotNull(seen.Other)
        Assert.Equal(0, seen.Asked)
    End Sub
End Class
