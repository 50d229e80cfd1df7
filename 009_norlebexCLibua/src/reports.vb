' Edits, checks and prints the document checklist held under the key "NORLEBEX.CLIBUA".
' ReportCURNode hosts a FormCLibua for one category and loads the stored
' ChecklisteUnterlagenRating into it. RenderCUR turns that checklist into a table of catalog
' documents whose answer is not 1, grouped by category. SetDocument or SetData must fill the list
' before RenderTable runs. RenderCUR2 differs only in reporting documents whose wichtig flag is
' False.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Nodes
Imports Evdavik.Render

Public Class ReportCURNode
    Inherits PrintableNode

#Region " forms &co "
    ''' <summary>
    ''' Created on the first call to control(), so ToForm expects control() to have run before it.
    ''' </summary>
    Protected form As FormCLibua
    Protected m_c As DocumentCategory
    ''' <summary>The document member the answers are kept in (node switch; the bank-talk checklist keeps them in TELDAREL.CUR).</summary>
    Public member As String = "NORLEBEX.CLIBUA"
    Public Sub New(ByVal c As DocumentCategory)
        m_c = c
        MyBase.Text = c.name
    End Sub

    ''' <summary>
    ''' Creates the form once and hands back the same instance on every later call.
    ''' </summary>
    Public Overrides Function control() As Control
        If form Is Nothing Then
            form = New FormCLibua(m_c)
        End If
        Return form
    End Function
#End Region
#Region " von/zum Data "
    ''' <summary>
    ''' When a document is attached, its entry under member is wrapped in SafeWrap and the wrapper's
    ''' Content is handed to the form.
    ''' </summary>
    Public Overrides Sub ToForm()
        If Not (m_document Is Nothing) Then
            Me.form.data = New Documents.SafeWrap(Of ChecklisteUnterlagenRating)(m_document, member).Content
        End If
    End Sub

    Public Overrides Sub FromForm()
        Dim cur As ChecklisteUnterlagenRating = form.data
    End Sub

#End Region
    ''' <summary>
    ''' Joins the reports of direct child nodes whose type derives from PrintableNode and whose
    ''' Printable returns True. The text Printable puts in buh is discarded, and deeper nodes appear
    ''' only through their parent's own GetReport.
    ''' </summary>
    Public Overloads Overrides Function GetReport(ByVal args As ParagraphCreationArguments) As Report
        Dim r As New Render.Report()
        Dim t As TreeNode
        For Each t In MyBase.Nodes
            If t.GetType.IsSubclassOf(GetType(PrintableNode)) Then
                Dim nd As FormNode = t
                Dim buh As String = ""
                If nd.Printable(buh) Then
                    r.Append(CType(t, FormNode).GetReport(args))
                End If
            End If
        Next
        Return r
    End Function

End Class

''' <summary>
''' One checklist document together with the answer code that caused it to be listed.
''' </summary>
Public Class MissingDocument
    Public antwort As Integer
    Public doc As RatingDocument

    Public Sub New(ByVal antwort As Integer, ByVal doc As RatingDocument)
        Me.antwort = antwort
        Me.doc = doc
    End Sub
End Class

''' <summary>
''' The listed documents of one catalog category, kept under the category's name.
''' </summary>
Public Class MissingDocuments
    Private m_category As String
    Private m_documents As List(Of MissingDocument)

    Public ReadOnly Property category() As String
        Get
            Return m_category
        End Get
    End Property

    Public ReadOnly Property documents() As List(Of MissingDocument)
        Get
            Return m_documents
        End Get
    End Property

    Public Sub New(ByVal category As String)
        m_category = category
        m_documents = New List(Of MissingDocument)
    End Sub
End Class

<ReportAttribute("REPCLIBUA1", "Wichtige Informationsbedarf Unternehmensanalyse")> _
Public Class RenderCUR
    Inherits TableRenderInfo
    Implements IRenderDocument

#Region " Data "

    ''' <summary>
    ''' Built by SetData with one entry per category that holds at least one listed document, then
    ''' read by RenderTable.
    ''' </summary>
    Protected m_missing As New List(Of MissingDocuments)
    ''' <summary>
    ''' Only documents whose wichtig flag equals this value are reported.
    ''' </summary>
    Protected m_wichtig As Boolean = True
#End Region
#Region " Rendering "
    Public Overrides Sub RenderTable(ByVal r As Evdavik.Render.RenderLayoutArgs)
        Me.table = New Elements.Table.TableDef()
        table.CellPadding = 4
        table.Columns(0).minwidth = 200

        Dim row As Elements.Table.TableRow
        ' The header row with the localized title is added only when printing.
        If r.printing Then
            row = Me.table.AddRow(New Elements.Table.TableRow())
            row.CopyProperties(Elements.Table.TableStyles.Header)
            row.AddCell(Central.Instance.[Get](Of ILocalizeString)(Sole.Translator)("CUR.Report"), False)
            row.isheader = True
            row.keeptogether = True
        End If

        ' An empty list, which is also the state before SetData has ever run, gives a single row
        ' with the "CUR.Complete" text.
        If m_missing.Count = 0 Then
            row = table.AddRow()
            row.keeptogether = True
            row.AddCell(Central.Instance.[Get](Of ILocalizeString)(Sole.Translator)("CUR.Complete"), False)

        Else
            For Each md As MissingDocuments In m_missing
                row = table.AddRow()
                row.keeptogether = True
                row.CopyProperties(Elements.Table.TableStyles.Header)
                row.AddCell(md.category, False).colspan = 2
                For Each mdd As MissingDocument In md.documents
                    row = table.AddRow()
                    row.keeptogether = True
                    row.AddCell(mdd.doc.name, False)
                    ' Codes 0, 2 and 3 add a second cell with fixed text, while any other code
                    ' leaves the row with only the document name.
                    Select Case mdd.antwort
                        Case 0 : row.AddCell("keine Antwort", False)
                        Case 2 : row.AddCell("teilweise vorhanden", False)
                        Case 3 : row.AddCell("nicht vorhanden", False)
                    End Select
                Next
                ' Within each category, only the last document row has keeptogether cleared.
                row.keeptogether = False
            Next

        End If

        table.Columns(0).maxwidth = r.pagewidth
        Me.table.BoxFrame = New Pen(Elements.Table.TableStyles.OuterFrameColor, 2)
        Me.table.setInnerFrame(New Pen(System.Drawing.Color.LightGray, 1))
        Me.table.Render(r.g)
    End Sub

#End Region
#Region " Document "
    ''' <summary>
    ''' Example: a category with A (wichtig True, answer 1), B (True, answer 3) and C (False, answer
    ''' 0) gives RenderCUR only B, labelled "nicht vorhanden", and gives RenderCUR2 only C.
    ''' </summary>
    Public Sub SetData(ByVal cur As ChecklisteUnterlagenRating)
        m_missing.Clear()
        For Each cat As DocumentCategory In katalog.CUR.categories
            Dim md As New MissingDocuments(cat.name)
            For Each d As RatingDocument In cat.documents
                If d.wichtig = m_wichtig Then
                    ' The checklist is indexed by document id, so each catalog document needs an
                    ' entry with that id.
                    Dim a As Integer = cur(d.id).answer
                    If a <> 1 Then
                        md.documents.Add(New MissingDocument(a, d))
                    End If
                End If
            Next
            If md.documents.Count > 0 Then
                m_missing.Add(md)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the same key that katalog.CUR and ReportCURNode.member use by default.
    ''' </summary>
    Public Sub SetDocument(ByVal doc As Documents.IDocument) Implements IRenderDocument.SetDocument
        SetData(DirectCast(doc("NORLEBEX.CLIBUA"), ChecklisteUnterlagenRating))
    End Sub

#End Region
End Class

<ReportAttribute("REPCLIBUA2", "Unwichtige Informationsbedarf Unternehmensanalyse")> _
Public Class RenderCUR2
    Inherits RenderCUR
    Public Sub New()
        MyBase.New()
        m_wichtig = False
    End Sub
End Class
