''' <summary>
''' Registers the "MarakonMatrix" node, which renders the matrix chart followed by the help table.
''' OnSetDocument wraps the document in a UWDocument, and SetData feeds it to the first render info.
''' The document must therefore be set before SetData, and the chart must stay at index 0.
''' </summary>
<Global.Evdavik.Infrastructure.Attributes.Node("MarakonMatrix", "Marakon-Matrix")> _
Public Class ReportMarakonMatrixNode
    Inherits Evdavik.Nodes.PrintableRenderedNode
    Dim unt As UWDocument
    Protected Overrides Sub OnSetDocument()
        MyBase.OnSetDocument()
        unt = New UWDocument(m_document)
    End Sub
    Public Overrides Sub SetData(ri As Evdavik.Render.Paragraph)
        CType(ri(0), RenderMarakonmatrix).setdata(unt)
    End Sub

    Public Overrides Function CreateRenderInfo(printing As Boolean) As Evdavik.Render.Paragraph
        Dim nritems As Generic.IEnumerable(Of Evdavik.Render.RenderInfo) = _
            New Evdavik.Render.RenderInfo() {New RenderMarakonmatrix(printing), _
                                           New norlebex.UWert.Forms.RenderMarakonHelp()}

        Return New Evdavik.Render.Paragraph(nritems, Me)

    End Function

End Class
