Imports Evdavik
Imports System.Xml.Serialization

<XmlRoot("FileHandling")> Public Class FileHandlingOptions
    Public Shared ReadOnly DefaultSettingsName As SettingsKey(Of FileHandlingOptions) = "FileHandling"
    Public Delegate Sub FileAutoSaveEventHandler()
    Public Event FileAutoSave As FileAutoSaveEventHandler
    Private WithEvents autosavetimer As New Timer
    Private _autosavetime As Integer

    Public Sub New()
        If AutoSave > 0 Then
            autosavetimer.Interval = AutoSave * 60 * 1000
            autosavetimer.Start()
        End If
    End Sub

    Private Sub autosavetimer_ellapse(sender As Object, e As EventArgs) Handles autosavetimer.Tick
        ' Fires on every Tick until AutoSave is set to zero or less.
        RaiseEvent FileAutoSave()
    End Sub

    Public ReOpenOnStart As Boolean
    Public SaveOnExit As Boolean
    Public SaveComputedValues As Boolean = True
    Public SaveSimResults As Boolean = True
    Public LockFile As Boolean = False
    Public DefaultPath As String
    Public OnStartup As Integer
    Public OpenTemplateFile As String
    Public OpenCopyNamingSchema As Integer
    Public OpenCopySaveMode As Integer
    Public OpenCopySaveLocation As String
    Public OpenCopySaveOverwrite As Integer
    <System.ComponentModel.DisplayName("Automatisch speichern (Minuten)")> Public Property AutoSave As Integer
        Get
            Return _autosavetime
        End Get
        Set(value As Integer)
            ' Stopping first makes every set restart the count, and zero or a negative value
            ' leaves the timer off.
            autosavetimer.Stop()
            _autosavetime = value
            If value > 0 Then
                ' Minutes become milliseconds, so 5 gives 300000; values above 35791 overflow
                ' Integer and throw.
                autosavetimer.Interval = _autosavetime * 60 * 1000
                autosavetimer.Start()
            End If
        End Set
    End Property
End Class
