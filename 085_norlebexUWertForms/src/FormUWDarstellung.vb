''' <summary>
''' Passes one document's parameters, plus its currency for risk-return, to two boxes.
''' </summary>
Public Class FormUWDarstellung

    Public Sub SetDocument(uw As UWDocument)

        Me.BoxRisikoRendite1.SetData(uw.UWParameter, uw.Currency)
        Me.BoxDarstellung1.SetData(uw.UWParameter)

    End Sub

End Class
