' Fills the navigation tree (NavBase.Program.DoBuildTree); applications override GetRootNode
' (079 StratNav.TreeBuilder).
Imports Evdavik.Nodes

Public Class TreeBuilder
    Protected Overridable Function GetRootNode(ByVal doc As IDocument) As FormNode()
        Return New FormNode() {}
    End Function

    ''' <summary>The tree shows the root nodes of doc; the old nodes are removed.</summary>
    Public Sub BuildTree(ByVal tree As TreeView, ByVal resolver As NodeResolver, ByVal doc As IDocument)
        tree.BeginUpdate()
        Try
            tree.Nodes.Clear()
            For Each n As FormNode In GetRootNode(doc)
                tree.Nodes.Add(n)
            Next
        Finally
            tree.EndUpdate()
        End Try
    End Sub
End Class
