' Builds an extra top-level menu from a menu definition, with one drop-down entry per item, each
' wired to its link by a DocumentLinkItemHandler.
Imports Evdavik.BaseCtrl
Imports Evdavik

Public Class InfoMenu
   Implements ICultureChanged

   Sub New(ByVal MenuStrip As MenuStrip, ByVal def As teldarel.common.menu)
      If Not def Is Nothing AndAlso Not def.items Is Nothing Then
         mihandlers = New List(Of DocumentLinkItemHandler)

         i = New ToolStripMenuItem
         Dim dlim As teldarel.common.menuitem
         Dim dli As ToolStripMenuItem
         ' If HelpMenu sits at index 3, the new menu takes index 3 and HelpMenu moves to 4;
         ' without HelpMenu it is appended.
         Dim idx As Integer = MenuStrip.Items.IndexOfKey("HelpMenu")
         If (idx < 0) Then
            idx = MenuStrip.Items.Count
         End If

         MenuStrip.Items.Insert(idx, i)
         For Each dlim In def.items
            dli = New ToolStripMenuItem
            ' Doubled ampersands show literally instead of marking an access key.
            dli.Text = dlim.titel.Replace("&", "&&")
            mihandlers.Add(New DocumentLinkItemHandler(dli, dlim.link))
            i.DropDownItems.Add(dli)
         Next

         Basics.ResourceCulture.Handle(Me)
      End If
   End Sub

   Protected mihandlers As List(Of DocumentLinkItemHandler)
   Protected i As ToolStripMenuItem

   Protected Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
      If Not i Is Nothing Then
         i.Text = "Information"
      End If
   End Sub
End Class
