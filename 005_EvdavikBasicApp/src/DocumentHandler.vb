' Coordinates the new, open, save and save-as commands for one shared current document. The
' command methods first ask CanDiscard, build file dialogs from the registered file types, and
' hand the actual reading and writing to an IDocumentStreamer. After each load, save or new, they
' record the file info, file type and unsaved state on CurrentDocument. When lockfile is set, the
' stream from the last load or save is kept in m_stream and reused by later saves instead of being
' closed. File-handling settings and the recent-file list are loaded lazily, and their events call
' back into OnFileAutoSave and OnMRUClick; a failed load is reported and replaced by a new
' document.
Option Explicit On
Option Strict On

Public Class DocumentHandler
    ''' <summary>
    ''' Stays Nothing until FileHandling is first read.
    ''' </summary>
    Dim m_filehandling As FileHandlingOptions
    ''' <summary>
    ''' Created by the first AddFileType call, which the constructor makes, so FindFileType and
    ''' FileTypes can iterate it without a null check.
    ''' </summary>
    Dim m_FileTypes As List(Of FileType)
    Dim m_DefaultExtension As String
    Dim m_DefaultFilename As String
    Dim m_DocumentStreamer As IDocumentStreamer
    ''' <summary>
    ''' Shared holder of the open document, its FileInfo, FileType and unsaved/readonly flags; every
    ''' load, save and new writes to it.
    ''' </summary>
    Dim m_CurrentDocument As CurrentDocument
    Dim m_MainWindow As IMainWindow
    Dim m_recentfiles As RecentFileList
    ''' <summary>
    ''' When True, CanDiscard treats the document as unsaved even if CurrentDocument.IsUnsaved is
    ''' False.
    ''' </summary>
    Dim m_AlwaysDirty As Boolean
    Public Event PrepareSave(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    ''' <summary>
    ''' When True, the stream from the last load or save is kept in m_stream rather than closed, and
    ''' DoFileSave writes through it.
    ''' </summary>
    Dim m_lockfile As Boolean
    Public Sub New(ByVal DefaultFilename As String, ByVal DefaultExtension As String, ByVal DocumentStreamer As IDocumentStreamer, ByVal current As CurrentDocument, ByVal mw As IMainWindow, ByVal appname As String)
        ' Both names are required because the extension becomes the fallback file type and the
        ' filename seeds the Save As dialog.
        If String.IsNullOrEmpty(DefaultFilename) Then Throw New ArgumentException("DefaultFilename is null")
        If String.IsNullOrEmpty(DefaultExtension) Then Throw New ArgumentException("DefaultExtension is null")
        m_DefaultFilename = DefaultFilename
        m_MainWindow = mw
        m_CurrentDocument = current
        ' Normalised so comparisons with Path.GetExtension match, e.g. "abc" becomes ".abc".
        If Not DefaultExtension.StartsWith(".") Then DefaultExtension = "." & DefaultExtension
        m_DefaultExtension = DefaultExtension
        m_DocumentStreamer = DocumentStreamer
        m_lockfile = False
        ' The default extension is always registered first, as a writable type labelled with
        ' appname and the localized "Files" text.
        Me.AddFileType(New PlainFileType(appname & " " & Central.Instance.Get(Of ILocalizeString)(Sole.Translator)("Files"), DefaultExtension, False))
        ' Lets OnDocumentInfoChanged add each newly associated file to the recent-file list.
        AddHandler m_CurrentDocument.DocumentInfoChanged, AddressOf OnDocumentInfoChanged
    End Sub
    ''' <summary>
    ''' Read from the settings service under the default name, or a fresh default instance if none
    ''' is stored; the FileAutoSave handler is attached only on that first read, since
    ''' m_filehandling is non-null afterwards.
    ''' </summary>
    Public Overridable ReadOnly Property FileHandling() As FileHandlingOptions
        Get
            If m_filehandling Is Nothing Then
                m_filehandling = Central.Instance.Get(Of ISettings)(Sole.Settings).Get(Of FileHandlingOptions)(FileHandlingOptions.DefaultSettingsName)
                If m_filehandling Is Nothing Then
                    m_filehandling = New FileHandlingOptions
                End If
                AddHandler m_filehandling.FileAutoSave, AddressOf OnFileAutoSave
            End If
            Return m_filehandling
        End Get
    End Property
    Public ReadOnly Property DefaultFilename() As String
        Get
            Return m_DefaultFilename
        End Get
    End Property
    Public Property AlwaysDirty() As Boolean
        Get
            Return m_AlwaysDirty
        End Get
        Set(ByVal value As Boolean)
            m_AlwaysDirty = value
        End Set
    End Property
    Public ReadOnly Property DefaultExtension() As String
        Get
            Return m_DefaultExtension
        End Get
    End Property

    ''' <summary>
    ''' Returns the new count, which is f's 1-based position. There is no duplicate check, so if two
    ''' types share an extension, FindFileType returns the later one.
    ''' </summary>
    Public Function AddFileType(ByVal f As FileType) As Integer
        If m_FileTypes Is Nothing Then m_FileTypes = New List(Of FileType)
        m_FileTypes.Add(f)
        Return m_FileTypes.Count
    End Function
    Public Property lockfile() As Boolean
        Get
            Return m_lockfile
        End Get
        Set(ByVal value As Boolean)
            m_lockfile = value
        End Set
    End Property
    ''' <summary>
    ''' Set only by the lockfile branches of loading and saving; CmdFileNew and OnExit close and
    ''' clear it.
    ''' </summary>
    Dim m_stream As IBaseStream
    Public ReadOnly Property BaseStream() As IBaseStream
        Get
            Return m_stream
        End Get
    End Property
    ''' <summary>
    ''' Matches the file's extension case-insensitively against the registered types and falls back
    ''' to the type for DefaultExtension; an empty name uses DefaultExtension directly. E.g. with
    ''' default ".abc" and a registered ".xml" type, "data.XML" yields the .xml type while
    ''' "data.txt" yields the .abc type.
    ''' </summary>
    Public Function FindFileType(ByVal filename As String) As FileType
        Dim ext As String
        If String.IsNullOrEmpty(filename) Then
            ext = DefaultExtension
        Else
            ext = IO.Path.GetExtension(filename)
        End If
        Dim lookup As FileType = Nothing
        Dim defaultfiletype As FileType = Nothing
        For Each f As FileType In m_FileTypes
            If String.Equals(ext, f.Extension, StringComparison.CurrentCultureIgnoreCase) Then lookup = f
            If String.Equals(DefaultExtension, f.Extension, StringComparison.CurrentCultureIgnoreCase) Then defaultfiletype = f
        Next
        ' Side effect: a document with no type yet gets the default type, even when the lookup
        ' itself succeeds.
        If m_CurrentDocument.CurrentFileType Is Nothing Then m_CurrentDocument.CurrentFileType = defaultfiletype
        If lookup Is Nothing Then
            Return defaultfiletype
        Else
            Return lookup
        End If
    End Function

    ''' <summary>
    ''' Proceeds only once CanDiscard agrees. Any held locked stream is released before the document
    ''' is replaced, and exceptions are reported rather than propagated.
    ''' </summary>
    Public Sub CmdFileNew()
        Try
            If CanDiscard() Then
                If m_stream IsNot Nothing Then
                    m_stream.Close(True)
                    m_stream = Nothing
                End If
                m_MainWindow.BeginWaitCursor()
                DoFileNew()
                m_MainWindow.EndWaitCursor()
            End If
        Catch ex As Exception
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists every type, including read-only ones, plus the generic type. FilterIndex is 1-based,
    ''' so the current type's array position is shifted by one; a type not in the list gives IndexOf
    ''' -1 and so FilterIndex 0.
    ''' </summary>
    Public Function FileOpenDialog(ByVal ofd As System.Windows.Forms.OpenFileDialog) As Boolean
        ofd.Filter = FileFilter(True)
        If m_CurrentDocument.CurrentFileType IsNot Nothing Then
            ofd.FilterIndex = Array.IndexOf(FileTypes(True), m_CurrentDocument.CurrentFileType) + 1
        End If
        ofd.FileName = ""
        If FileHandling IsNot Nothing Then
            ofd.InitialDirectory = FileHandling.DefaultPath
        End If
        ofd.DefaultExt = Me.DefaultExtension
        ofd.CheckFileExists = True
        ofd.CheckPathExists = True
        ofd.ShowReadOnly = True
        Return ofd.ShowDialog = Windows.Forms.DialogResult.OK
    End Function

    Public Sub CmdFileOpen()
        Try
            If CanDiscard() Then
                Dim ofd As New System.Windows.Forms.OpenFileDialog
                If FileOpenDialog(ofd) Then
                    ' FilterIndex - 1 maps the chosen filter back into the same FileTypes(True)
                    ' array the filter string was built from; picking the generic entry makes
                    ' DoFileOpen resolve the type from the extension.
                    DoFileOpen(ofd.FileName, ofd.ReadOnlyChecked, Me.FileTypes(True)(ofd.FilterIndex - 1))
                End If
            End If
        Catch ex As Exception
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Guard shared by CmdFileSave and CmdFileSaveAs; while one runs, a nested call such as one
    ''' from OnFileAutoSave returns without saving.
    ''' </summary>
    Dim saving As Boolean = False
    Public Function CmdFileSave() As Boolean
        If saving Then Return False
        saving = True
        Dim result As Boolean = False
        Try
            ' Goes to Save As when the document was never saved or its existing file is read-only;
            ' otherwise overwrites the current path with the current type.
            If (m_CurrentDocument.CurrentFileInfo Is Nothing) OrElse (m_CurrentDocument.CurrentFileInfo.Exists And m_CurrentDocument.CurrentFileInfo.IsReadOnly) Then
                result = DoFileSaveAs(Nothing, CType(m_CurrentDocument.CurrentFileType, FileType))
            Else
                result = DoFileSave(m_CurrentDocument.CurrentFileInfo.FullName, CType(m_CurrentDocument.CurrentFileType, FileType))
            End If
        Catch ex As Exception
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(ex)
        Finally
            saving = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Always shows the dialog, seeded with the current path when there is one; the save result is
    ''' not returned.
    ''' </summary>
    Public Sub CmdFileSaveAs()
        If saving Then Exit Sub
        saving = True
        Try
            If m_CurrentDocument.CurrentFileInfo Is Nothing Then
                DoFileSaveAs(Nothing, CType(m_CurrentDocument.CurrentFileType, FileType))
            Else
                DoFileSaveAs(m_CurrentDocument.CurrentFileInfo.FullName, CType(m_CurrentDocument.CurrentFileType, FileType))
            End If
        Catch ex As Exception
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(ex)
        Finally
            saving = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads filename into the current document. An empty or Nothing name just starts a new
    ''' document, and reopening the file already shown only prompts the FileAlreadyOpen message.
    ''' </summary>
    Public Sub DoFileOpen(ByVal filename As String, ByVal OpenReadOnly As Boolean, ByVal filetype As FileType)
        If filename IsNot Nothing And filename IsNot String.Empty Then
            If (m_CurrentDocument.CurrentFileInfo IsNot Nothing) AndAlso String.Equals(m_CurrentDocument.CurrentFileInfo.FullName, filename, StringComparison.CurrentCultureIgnoreCase) Then
                Central.Instance.Get(Of IConsole)(Sole.LocaleConsole).Prompt("FileAlreadyOpen", ConsoleCategory.Issue)
                Exit Sub
            End If
            Dim str As IBaseStream = Nothing
            Try
                m_MainWindow.BeginWaitCursor()
                ' A missing or generic type carries no specific format, so the type is resolved
                ' from the extension, falling back to the default type.
                If (filetype Is Nothing) OrElse (TypeOf (filetype) Is GenericFileType) Then
                    filetype = FindFileType(filename)
                End If
                'Try to read the stream:
                str = filetype.CreateStream(filename, OpenReadOnly, IO.FileMode.Open)
                ' A writable open was requested but the stream cannot write, so the user is asked
                ' whether to continue; No closes the stream and leaves the current document
                ' untouched.
                If Not OpenReadOnly And Not str.CanWrite Then
                    If Central.Instance.Get(Of IConsole)(Sole.Console).Question(String.Format(Central.Instance.Get(Of ILocalizeString)(Sole.Translator)("FileOpenReadonly"), filename), ConsoleResult.YesNo, ConsoleCategory.Question) = ConsoleResult.No Then
                        str.Close(True)
                        Exit Sub
                    End If
                End If
                ' The document is replaced before the stream is closed or kept, so a parse failure
                ' leaves the previous document until the catch blocks call DoFileNew.
                m_CurrentDocument.Document = m_DocumentStreamer.DoFileRead(str.Open(False), str)
                If lockfile = False Then
                    str.Close(True)
                Else 'associate with some other or new BaseStream
                    ' Any earlier held stream is closed for good, and the new one is kept after
                    ' Close(False) so DoFileSave can reopen it with Open(True).
                    If BaseStream IsNot Nothing Then BaseStream.Close(True)
                    m_stream = str
                    m_stream.Close(False)
                End If
                ' Reached only after a successful read, so a failed load never updates
                ' CurrentFileInfo or the file type.
                OnSuccessfullLoad(New IO.FileInfo(filename), filetype)
                m_MainWindow.EndWaitCursor()
            Catch ioex As System.IO.IOException
                m_MainWindow.EndWaitCursor()
                m_MainWindow.HideSplash()
                ' IO errors are wrapped as a user-level exception, other errors as an IOException
                ' naming the file; both end in a new document.
                Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New Evdavik.Basics.LocalUserUIException(ioex))
                DoFileNew()
                ' m_stream Is str only when the lockfile branch already kept the stream, which
                ' then stays owned by the handler.
                If str IsNot Nothing AndAlso (Not m_stream Is str) Then str.Close(True)
            Catch ex As Exception
                m_MainWindow.EndWaitCursor()
                m_MainWindow.HideSplash()
                Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New IO.IOException(String.Format("Lesefehler in Datei {0}", filename), ex))
                DoFileNew()
                If str IsNot Nothing AndAlso (Not m_stream Is str) Then str.Close(True)
            Finally
                m_MainWindow.EndWaitCursor()
            End Try
        Else
            DoFileNew()
        End If
    End Sub

    ''' <summary>
    ''' Loads from an in-memory stream the same way DoFileOpen loads a file, wrapping it in a
    ''' MemoryFile. InitializeDocument, when given, runs on the parsed document before it becomes
    ''' current, and the result is recorded under a FileInfo named "in memory" with a
    ''' MemoryFileType.
    ''' </summary>
    Public Sub DoStreamOpen(ByVal str As IO.MemoryStream, ByVal InitializeDocument As Action(Of Object))
        Dim memstr As IBaseStream = Nothing
        Try
            m_MainWindow.BeginWaitCursor()
            memstr = New MemoryFile(str)
            Dim _doc As Object = m_DocumentStreamer.DoFileRead(str, memstr)
            If InitializeDocument IsNot Nothing Then InitializeDocument.Invoke(_doc)
            m_CurrentDocument.Document = _doc
            If lockfile = False Then
                memstr.Close(True)
            Else 'associate with some other or new BaseStream
                If BaseStream IsNot Nothing Then BaseStream.Close(True)
                m_stream = memstr
                m_stream.Close(False)
            End If
            OnSuccessfullLoad(New IO.FileInfo("in memory"), New MemoryFileType)
            m_MainWindow.EndWaitCursor()
        Catch ioex As System.IO.IOException
            m_MainWindow.EndWaitCursor()
            m_MainWindow.HideSplash()
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New Evdavik.Basics.LocalUserUIException(ioex))
            DoFileNew()
            If memstr IsNot Nothing AndAlso (Not m_stream Is memstr) Then memstr.Close(True)
        Catch ex As Exception
            m_MainWindow.EndWaitCursor()
            m_MainWindow.HideSplash()
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New IO.IOException("Lesefehler in Stream", ex))
            DoFileNew()
            If memstr IsNot Nothing AndAlso (Not m_stream Is memstr) Then memstr.Close(True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the current document to filename and returns True on success. If a PrepareSave
    ''' handler cancels, the user is instead asked whether to discard changes, and a Yes answer is
    ''' returned as True so CanDiscard lets the caller proceed.
    ''' </summary>
    Public Overridable Function DoFileSave(ByVal filename As String, ByVal filetype As FileType) As Boolean
        If PrepareSaveDocument() = False Then Return MessageBox.Show(Central.Instance.Get(Of ILocalizeString)(Sole.Translator)("DiscardChanges"), Message.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes
        Dim success As Boolean = False
        Dim mys As IBaseStream = Nothing
        Try
            m_MainWindow.BeginWaitCursor()
            If (filetype Is Nothing) OrElse (TypeOf (filetype) Is GenericFileType) Then
                filetype = FindFileType(filename)
            End If
            Dim str As IO.Stream
            ' The held stream is reused when it already points at filename. Otherwise a new stream
            ' is created with FileMode.Create and swapped in only if writable, so a failed create
            ' keeps the old held stream.
            If lockfile Then
                If m_stream Is Nothing Then
                    Dim myst As IBaseStream = filetype.CreateStream(filename, False, IO.FileMode.Create)
                    If myst.CanWrite = False Then
                        Message.Box("FileSaveFailed")
                        Return False
                    End If
                    m_stream = myst
                ElseIf filename <> m_stream.FileName Then
                    Dim myst As IBaseStream = filetype.CreateStream(filename, False, IO.FileMode.Create)
                    If myst.CanWrite = False Then
                        Message.Box("FileSaveFailed")
                        Return False
                    End If
                    m_stream.Close(True)
                    m_stream = myst
                End If
                ' A held stream that refuses saving ends the save with False and no message.
                If m_stream.CanSave = False Then
                    Return False
                End If
                str = m_stream.Open(True)
            Else
                mys = filetype.CreateStream(filename, False, IO.FileMode.Create)
                str = mys.Open(True)
            End If
            Dim mydoc As Object = m_CurrentDocument.Document
            m_DocumentStreamer.DoFileWrite(mydoc, str, filename)
            ' Runs before the stream is closed, so path and type are recorded even if the close
            ' below throws and the method returns False.
            OnSuccessfullSave(New IO.FileInfo(filename), filetype)
            ' Without lockfile the written stream is closed and any held stream released. With
            ' lockfile it is flushed, CutLength is applied and the stream is kept via Close(False)
            ' for the next save.
            If lockfile = False Then
                str.Close()
                If BaseStream IsNot Nothing Then BaseStream.Close(True)
            Else
                str.Flush()
                BaseStream.CutLength()
                BaseStream.Close(False)
            End If
            success = True
        Catch ex As Exception
            m_MainWindow.EndWaitCursor()
            m_MainWindow.HideSplash()
            ' The error names the file; only a stream created in this call is closed, and a held
            ' stream stays in m_stream.
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New IO.IOException(filename, ex))
            If mys IsNot Nothing Then mys.Close(True)
        Finally
            m_MainWindow.EndWaitCursor()
        End Try
        Return success
    End Function

    Public Function DoFileSaveAs(ByVal filename As String, ByVal filetype As FileType) As Boolean
        Dim saveFileDialog1 As New SaveFileDialog
        saveFileDialog1.Filter = FileFilter(False)
        saveFileDialog1.AddExtension = True
        ' With no type, FindFileType(Nothing) yields the default type.
        If filetype Is Nothing Then filetype = FindFileType(filename)
        If filetype IsNot Nothing Then saveFileDialog1.FilterIndex = Array.IndexOf(FileTypes(False), filetype) + 1
        saveFileDialog1.DefaultExt = DefaultExtension
        If FileHandling IsNot Nothing Then saveFileDialog1.InitialDirectory = FileHandling.DefaultPath
        ' In Visual Basic a Nothing string equals "", so a never-saved document also gets
        ' DefaultFilename.
        If filename = "" Then
            saveFileDialog1.FileName = DefaultFilename
        Else
            ' Seeds the directory and base name without the extension, e.g. C:\docs\report.abc
            ' becomes C:\docs\report, so AddExtension can append the extension of the chosen
            ' filter.
            saveFileDialog1.FileName = IO.Path.Combine(IO.Path.GetDirectoryName(filename), IO.Path.GetFileNameWithoutExtension(filename))
        End If
        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' FilterIndex - 1 indexes FileTypes(False), the same writable-only list the filter
            ' string came from.
            If DoFileSave(saveFileDialog1.FileName, FileTypes(False)(saveFileDialog1.FilterIndex - 1)) Then
                OnSuccessfullSave(New IO.FileInfo(saveFileDialog1.FileName), FileTypes(False)(saveFileDialog1.FilterIndex - 1))
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Subscribers veto a save by setting Cancel; returns True when no handler cancelled, including
    ''' when there are no subscribers.
    ''' </summary>
    Public Overridable Function PrepareSaveDocument() As Boolean
        Dim args As New System.ComponentModel.CancelEventArgs
        args.Cancel = False
        RaiseEvent PrepareSave(Me, args)
        Return args.Cancel = False
    End Function

    ''' <summary>
    ''' A clean document may always be replaced. A dirty one prompts Yes/No/Cancel only when
    ''' auto-save is off or the document has no file; otherwise the answer is taken as No. Yes
    ''' returns CmdFileSave's result, so a failed or cancelled save keeps the document.
    ''' </summary>
    Public Overridable Function CanDiscard() As Boolean
        If m_CurrentDocument.IsUnsaved Or AlwaysDirty Then
            Dim r As ConsoleResult
            If FileHandling.AutoSave = 0 Or m_CurrentDocument.CurrentFileInfo Is Nothing Then
                r = Central.Instance.Get(Of IConsole)(Sole.LocaleConsole).Question("SaveChanges", ConsoleResult.YesNoCancel, ConsoleCategory.Question)
                If r = (ConsoleResult.Cancel) Then Return False
            Else
                r = ConsoleResult.No
            End If
            If r = ConsoleResult.Yes Then Return Me.CmdFileSave()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only releases the held stream; it neither checks SaveOnExit nor saves.
    ''' </summary>
    Public Overridable Sub OnExit()
        If m_stream IsNot Nothing Then
            m_stream.Close(True)
            m_stream = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Created once and reused, so FileTypes holds the same instance each time and Array.IndexOf
    ''' can find a generic type stored as CurrentFileType.
    ''' </summary>
    Dim m_generic As GenericFileType
    Public ReadOnly Property GenericFileType() As GenericFileType
        Get
            If m_generic Is Nothing Then m_generic = New GenericFileType()
            Return m_generic
        End Get
    End Property

    ''' <summary>
    ''' Registered types in order, minus read-only ones unless IncludeReadonly, always ending with
    ''' the generic type. E.g. writable A and read-only B give [A, B, generic] for opening and [A,
    ''' generic] for saving.
    ''' </summary>
    Public Overridable Function FileTypes(ByVal IncludeReadonly As Boolean) As FileType()
        Dim l As New List(Of FileType)
        For Each ft As FileType In m_FileTypes
            If ft.IsReadOnly = False Or IncludeReadonly Then l.Add(ft)
        Next
        l.Add(Me.GenericFileType)
        Return l.ToArray
    End Function

    ''' <summary>
    ''' Joins each type's FilterString with "|" in FileTypes order, so a dialog FilterIndex minus
    ''' one indexes that same array.
    ''' </summary>
    Public Overridable Function FileFilter(ByVal IncludeReadonly As Boolean) As String
        Dim l As New List(Of String)
        For Each ft As FileType In FileTypes(IncludeReadonly)
            l.Add(ft.FilterString)
        Next
        Return String.Join("|", l.ToArray)
    End Function

    ''' <summary>
    ''' FileClick handler of the recent-file list; opens the file writable, with the type taken from
    ''' its extension.
    ''' </summary>
    Public Sub OnMRUClick(ByVal filename As String)
        If (CanDiscard()) Then
            DoFileOpen(filename, False, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' True only when AutoSave is positive; zero or negative values count as off.
    ''' </summary>
    Public Overridable ReadOnly Property AutoSaveDocument() As Boolean
        Get
            If FileHandling Is Nothing Then
                Return False
            Else
                Return (FileHandling.AutoSave > 0)
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property SaveOnExit() As Boolean
        Get
            If FileHandling Is Nothing Then
                Return False
            Else
                Return FileHandling.SaveOnExit
            End If
        End Get
    End Property

    ''' <summary>
    ''' Saves only a dirty document, ignoring AlwaysDirty; a never-saved document goes through the
    ''' Save As dialog via CmdFileSave.
    ''' </summary>
    Protected Overridable Sub OnFileAutoSave()
        If m_CurrentDocument.IsUnsaved Then
            CmdFileSave()
        End If
    End Sub
    Public Overridable Sub OnSuccessfullLoad(ByVal filename As IO.FileInfo, ByVal FileType As FileType)
        m_CurrentDocument.CurrentFileInfo = filename
        m_CurrentDocument.CurrentFileType = FileType
        m_CurrentDocument.IsUnsaved = False
    End Sub

    Public Overridable Sub OnSuccessfullSave(ByVal filename As IO.FileInfo, ByVal FileType As FileType)
        m_CurrentDocument.CurrentFileInfo = filename
        m_CurrentDocument.CurrentFileType = FileType
        m_CurrentDocument.IsUnsaved = False
    End Sub

    ''' <summary>
    ''' CurrentFileType is left unchanged, so a later save uses the previous type.
    ''' </summary>
    Protected Sub DoFileNew()
        m_CurrentDocument.Document = m_DocumentStreamer.DoFileNew()
        m_CurrentDocument.CurrentFileInfo = Nothing
        m_CurrentDocument.IsUnsaved = False
        m_CurrentDocument.IsReadonly = False
    End Sub
    ''' <summary>
    ''' With no arguments, DocumentStartupHandler receives the settings, the recent files and
    ''' DoFileNewFromTemplate as callback; otherwise only the first argument is opened.
    ''' </summary>
    Public Sub ProcessCommandline(ByVal args As String())
        Try
            If args.Length = 0 Then
                DocumentStartupHandler.ProcessStartup(Me.FileHandling, Me.recentfiles, AddressOf DoFileNewFromTemplate)
            Else
                DoFileOpen(args(0), False, Nothing)
            End If
            If m_CurrentDocument.CurrentFileInfo Is Nothing Then
                m_CurrentDocument.OnDocumentInfoChanged()
            End If
        Catch ex As Exception
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New Evdavik.Basics.LocalUserUIException(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Loaded lazily like FileHandling, with the FileClick handler attached only on the first read.
    ''' </summary>
    Public Overridable ReadOnly Property recentfiles() As RecentFileList
        Get
            If m_recentfiles Is Nothing Then
                m_recentfiles = Central.Instance.Get(Of ISettings)(Sole.Settings).Get(Of RecentFileList)(RecentFileList.DefaultSettingsName)
                If m_recentfiles Is Nothing Then
                    m_recentfiles = New RecentFileList
                End If
                AddHandler m_recentfiles.FileClick, AddressOf OnMRUClick
            End If
            Return m_recentfiles
        End Get
    End Property
    ''' <summary>
    ''' The non-short-circuit And evaluates both sides, so the recent-file list is loaded even when
    ''' FileInfo is Nothing.
    ''' </summary>
    Protected Sub OnDocumentInfoChanged(ByVal sender As Evdavik.Documents.IDocumentInformation)
        If (sender.FileInfo IsNot Nothing) And (recentfiles IsNot Nothing) Then
            recentfiles.AddFile(sender.FileInfo.FullName)
        End If
    End Sub
    ''' <summary>
    ''' With neither file, a new document is created; with only a template, the template is opened
    ''' as is. With both, the template is opened and then pointed at newFileInfo and marked clean,
    ''' so the next save writes to the new file.
    ''' </summary>
    Private Sub DoFileNewFromTemplate(ByVal templateFileInfo As IO.FileInfo, ByVal newFileInfo As IO.FileInfo)
        If templateFileInfo Is Nothing AndAlso newFileInfo Is Nothing Then
            DoFileNew()
        ElseIf newFileInfo Is Nothing Then
            DoFileOpen(templateFileInfo.FullName, False, Nothing)
        Else
            DoFileOpen(templateFileInfo.FullName, False, Nothing)
            m_CurrentDocument.CurrentFileInfo = newFileInfo
            m_CurrentDocument.IsUnsaved = False
            m_CurrentDocument.IsReadonly = False
        End If
    End Sub

End Class
