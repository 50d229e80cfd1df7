' Holds the program's file-handling settings, which XmlSerializer writes under the root element
' FileHandling and a property grid shows with German categories and labels. The AutoSave property
' drives a private timer: each positive value restarts it with that many minutes, and every tick
' raises FileAutoSave so a subscriber can do the saving.
Imports Evdavik
Imports System.Xml.Serialization

<XmlRoot("FileHandling")> Public Class FileHandlingOptions
    ''' <summary>
    ''' The string literal converts implicitly to the key type, whose type argument binds it to this
    ''' class.
    ''' </summary>
    Public Shared ReadOnly DefaultSettingsName As SettingsKey(Of FileHandlingOptions) = "FileHandling"
    Public Delegate Sub FileAutoSaveEventHandler()
    Public Event FileAutoSave As FileAutoSaveEventHandler
    Private WithEvents autosavetimer As New Timer
    ''' <summary>
    ''' Holds minutes, not milliseconds, and only the AutoSave setter writes it.
    ''' </summary>
    Private _autosavetime As Integer

    ''' <summary>
    ''' The timer runs only while AutoSave is positive, so when XmlSerializer sets AutoSave after
    ''' construction, that setter is what arms it.
    ''' </summary>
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

    ''' <summary>
    ''' Public fields without attributes are still serialized, but a property grid lists only
    ''' properties, so this field and SaveComputedValues are not editable there.
    ''' </summary>
    Public ReOpenOnStart As Boolean
    <ComponentModel.Category("Speichern"), ComponentModel.DisplayName("Beim Beenden speichern")> Public Property SaveOnExit As Boolean
    Public SaveComputedValues As Boolean = True
    <ComponentModel.Category("Speichern"), ComponentModel.DisplayName("Simulationsergebnisse speichern")> Public Property SaveSimResults As Boolean = True
    <ComponentModel.Category("Speichern"), ComponentModel.DisplayName("Datei sperren")> Public Property LockFile As Boolean = False
    <ComponentModel.Category("Speichern"), ComponentModel.DisplayName("Standardordner (Öffnen, Speichern)")> Public Property DefaultPath As String
    ''' <summary>
    ''' Nothing here checks this value or the three Arbeitskopie codes against the codes in their
    ''' descriptions, so any Integer is stored.
    ''' </summary>
    <ComponentModel.Category("Programmstart"), ComponentModel.DisplayName("Datei öffnen"), ComponentModel.Description("0 = nichts, 1 = zuletzt geöffnete Datei, 2 = Vorlage")> Public Property OnStartup As Integer
    <ComponentModel.Category("Programmstart"), ComponentModel.DisplayName("Vorlagendatei")> Public Property OpenTemplateFile As String
    <ComponentModel.Category("Arbeitskopie"), ComponentModel.DisplayName("Dateiname"), ComponentModel.Description("0 = wie das Original, 1 = ""Kopie von"" davor, 2 = Datum und Uhrzeit angehängt")> Public Property OpenCopyNamingSchema As Integer
    <ComponentModel.Category("Arbeitskopie"), ComponentModel.DisplayName("Ort"), ComponentModel.Description("0 = keine Kopie, 1 = Ordner des Originals, 2 = der angegebene Ordner")> Public Property OpenCopySaveMode As Integer
    <ComponentModel.Category("Arbeitskopie"), ComponentModel.DisplayName("Ordner")> Public Property OpenCopySaveLocation As String
    <ComponentModel.Category("Arbeitskopie"), ComponentModel.DisplayName("Vorhandene Datei"), ComponentModel.Description("0 = überschreiben, 1 = Nummer anhängen")> Public Property OpenCopySaveOverwrite As Integer
    <ComponentModel.Category("Speichern"), System.ComponentModel.DisplayName("Automatisch speichern (Minuten)")> Public Property AutoSave As Integer
        Get
            Return _autosavetime
        End Get
        Set(value As Integer)
            ' Stopping first makes every set restart the count, and zero or a negative value
            ' leaves the timer off.
            autosavetimer.Stop()
            ' The value is kept even when zero or negative, so after setting -3 the getter returns
            ' -3 while the timer stays stopped.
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
