''' <summary>
''' Declares contracts only: a main window that shows a wait cursor and hides a splash, a themable
''' logo, a stream source opened for reading or writing, and a document streamer that creates, reads
''' and writes documents.
''' </summary>
Public Interface IMainWindow
    Sub BeginWaitCursor()
    Sub EndWaitCursor()
    Sub HideSplash()
End Interface

Public Interface IMainLogoControl
    Sub SetTheme(ByVal backgroundColor As System.Drawing.Color, ByVal textColor As System.Drawing.Color, ByVal textFontName As String, ByVal splashLogoCentered As Boolean)
End Interface

Public Interface IBaseStream
    Function Open(ByVal ForWriting As Boolean) As System.IO.Stream
    Function CanWrite() As Boolean
    Function CanSave() As Boolean
    Sub Close(ByVal bPhysical As Boolean)
    Sub CutLength()
    Sub ClearFileName()
    ReadOnly Property FileName As String
End Interface

Public Interface IDocumentStreamer
    Sub DoFileWrite(ByVal Document As Object, ByVal str As System.IO.Stream, ByVal filename As String)
    Function DoFileNew() As Object
    ''' <summary>
    ''' Gets both the opened Stream and the IBaseStream it came from.
    ''' </summary>
    Function DoFileRead(ByVal str As System.IO.Stream, ByVal crn As IBaseStream) As Object
End Interface
