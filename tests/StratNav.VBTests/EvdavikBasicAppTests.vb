' Runs the basic application's document handling against a minimal XML document and checks saving,
' opening, templates and F1 help. Window ignores every call, and Errors rethrows whatever is
' reported, so a reported error fails the test instead of being shown. Streamer creates documents
' from a template whose one extension adds a single string member. The constructor prepares the
' shared Central registry with settings and the error handler that every DocumentHandler in these
' tests uses.
Imports System.Xml
Imports Evdavik
Imports Evdavik.BasicApp
Imports Evdavik.Documents
Imports Evdavik.GlobalRes

Public Class EvdavikBasicAppTests
    Class Window
        Implements IMainWindow
        Public Sub BeginWaitCursor() Implements IMainWindow.BeginWaitCursor
        End Sub
        Public Sub EndWaitCursor() Implements IMainWindow.EndWaitCursor
        End Sub
        Public Sub HideSplash() Implements IMainWindow.HideSplash
        End Sub
    End Class

    Class Errors
        Implements IErrorHandler
        Public Sub ReportError(ex As Exception) Implements IErrorHandler.ReportError
            ' The reported exception is wrapped and thrown back into the calling test.
            Throw New Exception("reported", ex)
        End Sub
    End Class

    Class Ext
        Inherits Extension
        Public Sub New()
            AddSpecification(New MemberSpecification(Of String)("VBTEST.NAME"))
        End Sub
    End Class

    Class Streamer
        Inherits DocumentStreamer
        ReadOnly m_template As New DocTemplate
        Public Sub New()
            m_template.RegisterExtension(New Ext)
        End Sub
        Protected Overrides Function CreateDocument() As IDocument
            ' Each new document gets an empty XmlDocument, so a test can append its own root
            ' element.
            Return New XMLBasedDocument(m_template) With {.XmlDocument = New XmlDocument}
        End Function
    End Class

    Class AppSettings
        Inherits System.Configuration.ApplicationSettingsBase
    End Class

    Public Sub New()
        ' NavBase.Program's shared constructor registers the translator, as at start-up.
        System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(NavBase.Program).TypeHandle)
        ' The empty settings class still gives SetSettings an ApplicationSettingsBase to work
        ' with.
        GlobalRes.My.SetSettings(Central.Instance, New AppSettings)
        Central.Instance.Set(Sole.ErrorHandler, CType(New Errors, IErrorHandler))
    End Sub

    <Fact>
    Public Sub DocumentIsSavedAndOpenedInEachFileTypeAndListedAsRecent()
        Dim streamer As New Streamer
        Dim current As New CurrentDocument
        ' Besides its default ".rsk" type, the handler gets a compressed and an encrypted file
        ' type. The extension of the path passed to DoFileSave chooses which one writes.
        Dim dh As New DocumentHandler("Neu", "rsk", streamer, current, New Window, "Test")
        dh.AddFileType(New CompressedFileType("GZip", ".rskz", False))
        dh.AddFileType(New EncryptedFileType("Verschlüsselt", ".rske", False))
        Dim dir = Path.Combine(Path.GetTempPath(), "EvdavikBasicAppFileTypes")
        Directory.CreateDirectory(dir)
        Dim files = {".rsk", ".rskz", ".rske"}.Select(Function(e) Path.Combine(dir, "doc" & e)).ToArray()

        For Each f In files
            Dim doc = CType(streamer.DoFileNew(), XMLBasedDocument)
            ' Each document's root text records the extension it is saved under, so reopening can
            ' show which file was read.
            doc.XmlDocument.AppendChild(doc.XmlDocument.CreateElement("Unternehmen")).InnerText = Path.GetExtension(f)
            current.Document = doc
            Assert.True(dh.DoFileSave(f, Nothing))
        Next
        Dim head = files.Select(Function(f) File.ReadAllBytes(f).Take(2).ToArray()).ToArray()
        ' The plain file begins with an XML declaration, while the other two start with the byte
        ' pairs asserted below, which tells each stored format apart.
        Assert.Equal("<?", Text.Encoding.ASCII.GetString(head(0)))
        Assert.Equal(New Byte() {&H1F, &H8B}, head(1))
        Assert.Equal("HP", Text.Encoding.ASCII.GetString(head(2)))

        ' The current document is replaced before opening, so each assertion below can only pass
        ' on content read back from the file.
        dh.CmdFileNew()
        For Each f In files
            dh.DoFileOpen(f, False, Nothing)
            Assert.Equal(Path.GetExtension(f), CType(current.Document, XMLBasedDocument).XmlDocument.DocumentElement.InnerText)
            Assert.Equal(Path.GetExtension(f), current.CurrentFileType.Extension)
        Next
        ' The recent-file list puts the last opened file first, so its first three entries are the
        ' files in reverse order of opening.
        Assert.Equal(files.Reverse(), dh.recentfiles.MRU.Take(3))
    End Sub

    <Fact>
    Public Sub TemplateOpensAsTheNextNumberedCopyBesideIt()
        Dim streamer As New Streamer
        Dim current As New CurrentDocument
        Dim dh As New DocumentHandler("Neu", "rsk", streamer, current, New Window, "Test")
        Dim dir = Path.Combine(Path.GetTempPath(), "EvdavikBasicAppTemplate")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        Dim template = Path.Combine(dir, "plan.rsk")
        Dim doc = CType(streamer.DoFileNew(), XMLBasedDocument)
        doc.XmlDocument.AppendChild(doc.XmlDocument.CreateElement("Unternehmen"))
        current.Document = doc
        Assert.True(dh.DoFileSave(template, Nothing))
        dh.CmdFileNew()
        ' The file planB(3).rsk does not share the template's base name "plan", so it must not
        ' raise the copy number.
        File.WriteAllText(Path.Combine(dir, "planB(3).rsk"), "")
        With dh.FileHandling
            .OnStartup = 2
            .OpenTemplateFile = template
            .OpenCopySaveMode = 1
            .OpenCopySaveOverwrite = 1
        End With

        dh.ProcessCommandline(New String() {})
        ' With these settings an empty command line opens the template as the copy plan(1).rsk
        ' beside it.
        Assert.Equal(Path.Combine(dir, "plan(1).rsk"), current.CurrentFileInfo.FullName)
        ' without overwriting the working copy is the template itself, which opens as it is
        dh.CmdFileNew()
        dh.FileHandling.OpenCopySaveOverwrite = 0
        dh.ProcessCommandline(New String() {})
        Assert.Equal(template, current.CurrentFileInfo.FullName)
    End Sub

    <Fact>
    Public Sub HelpOnATreeWithNoSelectedNodeDoesNothing()
        Dim hlpevent As New Windows.Forms.HelpEventArgs(Drawing.Point.Empty)
        ' The tree has no selected node, so the request must stay unhandled.
        Call New HelpManager().OnTreeViewHelpRequested(New Windows.Forms.TreeView, hlpevent)
        Assert.False(hlpevent.Handled)
    End Sub

    Class NoHelpFileProgram
        Inherits NavBase.Program
        ''' <summary>
        ''' The empty help-file name leaves the panel with no help file to open.
        ''' </summary>
        Public Overrides ReadOnly Property helpfile As String
            Get
                Return ""
            End Get
        End Property
    End Class

    Class Panel
        Inherits DetailPanel1
        Public Sub New()
            MyBase.New(Nothing, New NoHelpFileProgram)
        End Sub
        ''' <summary>
        ''' Exposes the protected OnHelpRequested, so the test can raise F1 on the panel directly.
        ''' </summary>
        Public Sub PressF1(hlpevent As Windows.Forms.HelpEventArgs)
            OnHelpRequested(hlpevent)
        End Sub
    End Class

    <Fact>
    Public Sub F1OnAFocusedControlInTheDetailPanelIsHandledThere()
        Using form As New Windows.Forms.Form
            Dim panel As New Panel
            Dim box As New Windows.Forms.TextBox
            panel.Controls.Add(box)
            form.Controls.Add(panel)
            ' The form is shown first so that the text box can actually take focus.
            form.Show()
            box.Focus()
            Dim hlpevent As New Windows.Forms.HelpEventArgs(Drawing.Point.Empty)
            panel.PressF1(hlpevent)
            ' F1 is marked handled by the panel even though its program has no help file.
            Assert.True(hlpevent.Handled)
        End Using
    End Sub
End Class
