' Stores four financial figures in the document and exposes them on three pages. The extension
' registers the member "NORLEBEX.GR" as a GRData. The input node loads that object into
' UmsatzInput and lets the form write back into it. The display node shows the same object
' read-only through UmsatzDisplay. The report node builds a paragraph of chart, advice label,
' figures and market risks, then fills each part from the same GRData and document.
Imports System.Windows.Forms
Imports Evdavik.Documents
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Nodes
Imports Evdavik.Render
Imports Evdavik.Aggr

''' <summary>Turnover, fixed costs, equity and debt entered for the overall-risk indicator (document member "NORLEBEX.GR").</summary>
Public Class GRData
    Public umsatz As Double
    Public fixkosten As Double
    Public eigenkapital As Double
    Public fremdkapital As Double
End Class

<ExtensionAttribute("GesamtRisiko", "Gesamtrisiko")>
Public Class GesamtRisikoExtension
    Inherits Extension
    ''' <summary>
    ''' Member key shared by all three nodes; each casts the document's value at this key to GRData.
    ''' </summary>
    Public Const GR As String = "NORLEBEX.GR"
    ''' <summary>The document's currency (RDoc's currency/Currency pair is ambiguous in VB).</summary>
    Friend Shared Function Currency(ByVal doc As IDocument) As teldarel.common.currency
        ' Wraps the services' currency in the teldarel currency type that the forms and
        ' RenderFinanzzahlen take.
        Return CType(Evdavik.Services._AggrServicesExtension.Currency(doc), teldarel.common.currency)
    End Function
    Public Sub New()
        ' Registered with AutoCreate set, and every node casts the member straight to GRData
        ' without a null check.
        AddSpecification(New MemberSpecification(GR, GetType(GRData), "Gesamtrisiko") With {.AutoCreate = True})
        m_DisplayName = "NORLEBEX Gesamtrisiko"
    End Sub
End Class

''' <summary>Input of the four figures (UmsatzInput).</summary>
<NodeAttribute("GesamtRisikoInput", "Gesamtrisiko Eingabe")>
Public Class GesamtRisikoInputNode
    Inherits FormNode
    Private ReadOnly m_form As New UmsatzInput()
    Public Overrides Function control() As Control
        Return m_form
    End Function
    Public Overrides Sub ToForm()
        ' The currency text is handed over before the values.
        m_form.setcurrency(GesamtRisikoExtension.Currency(m_document).text)
        m_form.SetValue(CType(m_document(GesamtRisikoExtension.GR), GRData))
    End Sub
    Public Overrides Sub FromForm()
        ' The form writes into the very GRData object the document holds, so the document's member
        ' is not reassigned.
        m_form.GetValue(CType(m_document(GesamtRisikoExtension.GR), GRData))
    End Sub
End Class

''' <summary>Display of the four figures (UmsatzDisplay) beside the input.</summary>
<NodeAttribute("GesamtRisikoAnzeige", "Gesamtrisiko Kennzahlen")>
Public Class GesamtRisikoDisplayNode
    Inherits FormNode
    Private ReadOnly m_form As New UmsatzDisplay()
    Public Overrides Function control() As Control
        Return m_form
    End Function
    Public Overrides Sub ToForm()
        ' Same currency and GRData as the input node, but this node has only ToForm, so nothing is
        ' written back from here.
        m_form.setcurrency(GesamtRisikoExtension.Currency(m_document).text)
        m_form.SetValue(CType(m_document(GesamtRisikoExtension.GR), GRData))
    End Sub
End Class

''' <summary>Report: the overall-risk chart with its advice, the figures (UmsatzDisplay's) and the L/M risks.</summary>
<NodeAttribute("GesamtRisiko", "Gesamtrisiko")>
Public Class GesamtRisikoNode
    Inherits PrintableRenderedNode
    Public Overrides Function CreateRenderInfo(ByVal printing As Boolean) As Paragraph
        ' The chart is drawn at most 700 by 300.
        Dim p As New Paragraph(New ChartRenderInfo() With {.chart = New GesamtRisikoChart(), .MaxSize = New System.Drawing.Point(700, 300)}, Me)
        p.Add(New LabelRenderInfo())
        p.Add(New RenderFinanzzahlen())
        p.Add(New RenderGesamtRisikoMarkt())
        Return p
    End Function
    Public Overrides Sub SetData(ByVal ri As Paragraph)
        Dim data As GRData = CType(m_document(GesamtRisikoExtension.GR), GRData)
        Dim doc As New RDoc(m_document)
        ' The indices 0..3 follow the Add order in CreateRenderInfo, so reordering either method
        ' breaks these casts. The chart's update returns the text shown in the label.
        CType(ri(1), LabelRenderInfo).text = CType(CType(ri(0), ChartRenderInfo).chart, GesamtRisikoChart).update(data, m_document)
        CType(ri(2), RenderFinanzzahlen).SetData(data, GesamtRisikoExtension.Currency(m_document))
        ' The legend entries are copied into a new list of RisikoLegende before being passed
        ' along.
        CType(ri(3), RenderGesamtRisikoMarkt).SetData(New List(Of teldarel.data.RisikoLegende)(New norlebex.Risiken.Legende(doc).legende), data, doc)
    End Sub
End Class
