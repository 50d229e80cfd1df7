' Shows one link label per caption and NodeID pair, and turns a click on any of them into a
' PathClicked event carrying that pair's NodeID. SetItems reuses labels already in the panel and
' adds only the shortfall. It blanks the surplus instead of removing it, so the panel never
' shrinks.
Imports Evdavik.Nodes

Public Class PathControl

    ' Event declaration 
    Public Event PathClicked(ByVal sender As Object, ByVal target As NodeID)

    Public Sub SetItems(ByVal items As IList(Of KeyValuePair(Of String, NodeID)))
        ' The LinkClicked handler is attached only when a label is created, so reused labels never
        ' get a second handler.
        While FlowLayoutPanel1.Controls.Count < items.Count
            Dim linkLabel As New LinkLabel With { _
                .AutoSize = True, _
                .BackColor = Me.BackColor, _
                .ForeColor = Me.ForeColor, _
                .ActiveLinkColor = Me.ForeColor, _
                .LinkColor = Me.ForeColor, _
                .LinkBehavior = LinkBehavior.HoverUnderline, _
                .Font = New Font("Verdana", 8.25!)}
            AddHandler linkLabel.LinkClicked, AddressOf OnLinkClicked
            FlowLayoutPanel1.Controls.Add(linkLabel)
        End While
        For idx As Integer = 0 To items.Count - 1
            CType(FlowLayoutPanel1.Controls.Item(idx), LinkLabel).Text = items.Item(idx).Key
            CType(FlowLayoutPanel1.Controls.Item(idx), LinkLabel).Links.Clear()
            ' One link covers the whole caption and stores the NodeID as LinkData, which
            ' OnLinkClicked casts back. For example, the caption "Root" gets a link from 0 with
            ' length 4.
            CType(FlowLayoutPanel1.Controls.Item(idx), LinkLabel).Links.Add(New LinkLabel.Link(0, items.Item(idx).Key.Length, items.Item(idx).Value))
        Next
        For idx As Integer = items.Count To FlowLayoutPanel1.Controls.Count - 1
            CType(FlowLayoutPanel1.Controls.Item(idx), LinkLabel).Text = String.Empty
            CType(FlowLayoutPanel1.Controls.Item(idx), LinkLabel).Links.Clear()
        Next
    End Sub

    Public Sub OnLinkClicked(ByVal sender As Object, ByVal args As LinkLabelLinkClickedEventArgs)
        RaiseEvent PathClicked(Me, CType(args.Link.LinkData, NodeID))
    End Sub
End Class
