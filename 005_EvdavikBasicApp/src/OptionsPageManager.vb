' Keeps a registry of options page definitions, looked up by name without regard to case, and
' builds a modal options dialog for one document from a chosen subset of them. Each requested name
' is looked up and turned into an options creator, which is added to the dialog as a page.
' Listeners can then add their own tabs through AddOptions before the dialog opens. The dialog
' result is reported through OptionsOK or OptionsCancel, and help clicks come back out through
' OptionsHelp. A page must be registered with AddPage before a dialog that names it is opened.
Imports System.Windows.Forms
Imports Evdavik.BaseData


Public Class OptionsPageManager
    Private m_pages As Dictionary(Of String, OptionsPageDefinition)

    Public Sub New()
        MyBase.New()
        ' The comparer makes "toolpage" and "ToolPage" find the same definition.
        m_pages = New Dictionary(Of String, OptionsPageDefinition)(StringComparer.InvariantCultureIgnoreCase)
    End Sub

    Public Sub AddPage(ByVal opd As OptionsPageDefinition)
        ' Dictionary.Add throws ArgumentException on a name that is already present, so each
        ' definition name can be registered only once.
        m_pages.Add(opd.name, opd)
    End Sub

    ''' <summary>
    ''' Ruft die Options-Dialogbox auf, die durch die Pagearray der Optionspages festlegbar sind.
    ''' </summary>
    ''' <param name="doc">Fenster, für das die Optionen aufgezeigt werden sollen</param>
    Public Sub CmdOptions(ByVal doc As Evdavik.Documents.IDocument, Optional ByVal pages As IEnumerable(Of String) = Nothing)
        Dim form As New FormOptions(doc)

        ' With no page names, the dialog holds only the tabs that AddOptions handlers add.
        If Not pages Is Nothing Then
            Dim page As OptionsPageDefinition = Nothing
            Dim olist As New List(Of IOptionsCreator)
            For Each s In pages
                If m_pages.TryGetValue(s, page) Then
                    Try
                        ' olist holds the creators already made for this dialog, in requested
                        ' order, so each creator is given the ones before it; a page whose
                        ' creation throws is never added to it.
                        Dim opp As IOptionsCreator = page.CreateOptionsCreator(doc, olist)
                        olist.Add(opp)
                        form.AddPage(opp)
                    Catch ex As Exception
                        ' The failure is reported and the loop moves on to the next name, so one
                        ' broken page does not stop the dialog from opening.
                        Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New InvalidOperationException(String.Format("OptionsPage {0} konnte nicht erstellt werden ", s), ex))
                    End Try
                Else
                    Message.Box(String.Format("OptionsPage {0} nicht gefunden", s))
                End If
            Next
        End If

        ' Raised after the named pages are added, so tabs from handlers follow them.
        RaiseEvent AddOptions(form.TabControl1, form)

        AddHandler form.HelpClicked, AddressOf Me.OnOptionsHelp

        If form.ShowDialog = DialogResult.OK Then
            RaiseEvent OptionsOK()
        Else
            RaiseEvent OptionsCancel()
        End If
        ' ShowDialog does not dispose the form when it closes, so it is released here after the
        ' result events have run.
        form.Dispose()
    End Sub

    ''' <summary>
    ''' Ruft die Options-Dialogbox auf, die durch die Pagearray der Optionspages festlegbar sind..
    ''' </summary>
    ''' <param name="doc">Fenster, für das die Optionen aufgezeigt werden sollen</param>
    Public Sub CmdOptionsSelectedPages(ByVal doc As Evdavik.Documents.IDocument, ByVal pages As IEnumerable(Of String))
        ' Same flow as CmdOptions, except that unknown names are skipped without a message,
        ' exceptions from a creator are not caught, and AddOptions is not raised.
        Dim form As New FormOptions(doc)

        If Not pages Is Nothing Then
            Dim page As OptionsPageDefinition = Nothing
            Dim olist As New List(Of IOptionsCreator)
            For Each s In pages
                If m_pages.TryGetValue(s, page) Then
                    Dim opp As IOptionsCreator = page.CreateOptionsCreator(doc, olist)
                    olist.Add(opp)
                    form.AddPage(opp)
                End If
            Next
        End If

        AddHandler form.HelpClicked, AddressOf Me.OnOptionsHelp

        If form.ShowDialog = DialogResult.OK Then
            RaiseEvent OptionsOK()
        Else
            RaiseEvent OptionsCancel()
        End If
        form.Dispose()
    End Sub

    Public Event AddOptions(ByVal tc As TabControl, ByVal form As Evdavik.Documents.IFormOptions)

    Public Event OptionsOK()

    Public Event OptionsCancel()

    Public Event OptionsHelp(ByVal t As TabPage)
    Protected Sub OnOptionsHelp(ByVal t As TabPage)
        RaiseEvent OptionsHelp(t)
    End Sub

    ''' <summary>
    ''' Lets outside code raise AddOptions for a tab control and form it supplies itself.
    ''' </summary>
    Public Sub OnAddOptions(ByVal tc As TabControl, ByVal form As Evdavik.Documents.IFormOptions)
        RaiseEvent AddOptions(tc, form)
    End Sub
End Class
