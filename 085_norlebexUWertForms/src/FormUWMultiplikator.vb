' Fills three child boxes of a company value multiplier view from one document. SetDocument reads
' the parameter and growth objects by key, plus the actual and planned statements, then hands
' parts of them to each box.
Option Strict On
Option Explicit On
Imports Evdavik.BaseCtrl
Imports teldarel.data
Imports Evdavik.Documents
Imports Evdavik.Services

Public Class FormUWMultiplikator
    Inherits BaseControl

    ''' <summary>
    ''' subscribes document reader
    ''' </summary>
    Public Sub SetDocument(doc As Evdavik.Documents.IDocument)

        ' DirectCast throws if doc does not implement IReadonlyDoc.
        Dim uw = DirectCast(doc, IReadonlyDoc).Get(Of UnternehmenswertParameter)(VC.UWPARAMETER)
        Dim wp = DirectCast(doc, IReadonlyDoc).Get(Of Evdavik.Aggr.WachstumsParameter)(VC.WACHSTUM)

        Dim ist = DirectCast(doc, IReadonlyDoc).IstJahresabschluesse
        Dim plan = DirectCast(doc, IReadonlyDoc).PlanJahresabschluesse

        Me.BoxPreisschaetzung1.SetData(uw.Endwert, wp, plan)
        Me.BoxPersoenlicheSteuer1.SetData(uw.PersoenlicheSteuer)
        Me.BoxMultiplikator1.SetData(ist, plan, uw.Multiplikator)

    End Sub

End Class
