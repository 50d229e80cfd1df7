' Declares the RRProfil report node, whose paragraph wraps a RenderRRProfil chart.
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Nodes
Imports Evdavik.Render

<Node("RRProfil", "Risiko-Rendite-Profil")> _
Public Class RRProfilNode
  Inherits PrintableRenderedNode
  Public Sub New()
    MyBase.New
  End Sub
  Public Overrides Sub SetData(ri As Paragraph)
    ' ri(0) is the renderer built by CreateRenderInfo; it receives this node's document to plot.
    CType(ri(0), IRenderDocument).SetDocument(Me.m_document)
  End Sub
  Public Overrides Function CreateRenderInfo(printing As Boolean) As Paragraph
    Return New Paragraph(New RenderRRProfil(printing), Me)
  End Function
End Class
