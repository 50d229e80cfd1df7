Imports Evdavik.Infrastructure.Attributes

''' <summary>
''' Registers the document member NORLEBEX.CLIBUA (the answers) and the catalogue NORLEBEX.CLIBUA
''' (plain XML with root element CUR, shipped as Config/NORLEBEX.CLIBUA.xml).
''' </summary>
<ConfigFile("NORLEBEX.CLIBUA", "Checkliste Informationsbedarf Unternehmensanalyse", GetType(CUR))>
<Extension("CLibua", "Checkliste Informationsbedarf Unternehmensanalyse")>
Public Class CLibuaExtension
    Inherits Evdavik.Documents.Extension

    Public Sub New()
        AddSpecification(New MemberSpecification(Of ChecklisteUnterlagenRating)("NORLEBEX.CLIBUA"))
    End Sub
End Class

''' <summary>
''' Checklist of one category: each document is answered keine Antwort / vorhanden /
''' teilweise vorhanden / nicht vorhanden, each risk question keine Antwort or 1 (extrem riskant)
''' .. 7 (extrem vielversprechend); a choice is written straight into data.
''' </summary>
Public Class FormCLibua
    Inherits UserControl

    Private ReadOnly m_category As DocumentCategory
    Private ReadOnly m_boxes As New Dictionary(Of String, ComboBox)
    Private m_data As ChecklisteUnterlagenRating

    Public Sub New(ByVal c As DocumentCategory)
        m_category = c
        Dim t As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        For Each d As RatingDocument In c.documents.Concat(c.risks)
            Dim cb As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160, .Tag = d.id, .Enabled = False}
            If TypeOf d Is Risk Then
                cb.Items.AddRange(New Object() {"keine Antwort", "extrem riskant", "riskant", "weniger riskant", "neutral", "weniger vielversprechend", "vielversprechend", "extrem vielversprechend"})
            Else
                cb.Items.AddRange(New Object() {"keine Antwort", "vorhanden", "teilweise vorhanden", "nicht vorhanden"})
            End If
            AddHandler cb.SelectedIndexChanged, AddressOf AnswerChanged
            t.Controls.Add(New Label() With {.Text = d.name, .AutoSize = True})
            t.Controls.Add(cb)
            m_boxes(d.id) = cb
        Next
        Controls.Add(t)
    End Sub

    Public Property data() As ChecklisteUnterlagenRating
        Get
            Return m_data
        End Get
        Set(ByVal value As ChecklisteUnterlagenRating)
            m_data = Nothing
            For Each kv In m_boxes
                kv.Value.SelectedIndex = If(value Is Nothing, -1, value(kv.Key).answer)
                kv.Value.Enabled = value IsNot Nothing
            Next
            m_data = value
        End Set
    End Property

    Private Sub AnswerChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cb As ComboBox = DirectCast(sender, ComboBox)
        If m_data IsNot Nothing AndAlso cb.SelectedIndex >= 0 Then m_data(CStr(cb.Tag)).answer = cb.SelectedIndex
    End Sub
End Class

''' <summary>
''' Tree node of the checklist (node type "CLibua"): one child ReportCURNode per catalogue
''' category; its report joins the children's reports (ReportCURNode.GetReport).
''' </summary>
<Node("CLibua", "Checkliste Informationsbedarf Unternehmensanalyse")>
Public Class CLibuaNode
    Inherits ReportCURNode

    Public Sub New()
        Me.New(katalog.CUR)
    End Sub

    ''' <summary>The categories come from cur (024's real-estate checklist passes its own catalogue).</summary>
    Protected Sub New(ByVal cur As CUR)
        MyBase.New(New DocumentCategory() With {.name = "Checkliste Informationsbedarf Unternehmensanalyse"})
        If cur IsNot Nothing Then
            For Each c As DocumentCategory In cur.categories
                Nodes.Add(New ReportCURNode(c))
            Next
        End If
    End Sub

    Protected Overrides Sub OnSetDocument()
        MyBase.OnSetDocument()
        ' The category nodes answer into this node's document member.
        For Each n As Evdavik.Nodes.FormNode In Nodes
            If TypeOf n Is ReportCURNode Then DirectCast(n, ReportCURNode).member = member
            n.Document = m_document
        Next
    End Sub
End Class
