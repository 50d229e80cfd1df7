' Wraps RRProfilChart as chart render info with no arrow on the y axis.
Imports Evdavik.Render
Imports Evdavik.Documents
Imports Evdavik.Elements.Chart

Public Class RenderRRProfil
  Inherits ChartRenderInfo
  Implements IRenderDocument
  Implements Evdavik.Aggr.IAlternativeChild
  Private m_alternative As Int32
  Public Sub New(printing As Boolean)
    MyBase.New()
    Me.chart = New RRProfilChart(printing)
    CType(MyBase.chart.YAxis, AxisDef).witharrow = False
  End Sub
  Public Sub SetDocument(doc As Evdavik.Documents.IDocument) Implements Evdavik.Render.IRenderDocument.SetDocument
    ' The alternative is read only here, so it must be set before SetDocument; changing it
    ' afterwards does not redraw the chart.
    CType(MyBase.chart, RRProfilChart).setdata(New UWDocument(doc), Me.m_alternative)
  End Sub

  Public Property Alternative As Int32 Implements Evdavik.Aggr.IAlternativeChild.Alternative
    Get
      Return Me.m_alternative
    End Get
    Set(value As Int32)
      Me.m_alternative = value
    End Set
  End Property
End Class
