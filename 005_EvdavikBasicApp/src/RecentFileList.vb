' Maintains a most-recently-used list of file paths, newest first and capped at maxfiles. It
' mirrors the list as numbered entries below an anchor item, in either a classic MenuItem menu or
' a ToolStripMenuItem menu. AddFile and a trimming maxfiles change rebuild the menu, and each
' rebuild also drops paths whose files no longer exist on disk. Clicking an entry raises FileClick
' with the path taken back from the item text, and MRU lets the whole list be saved and restored
' as a string array.
Imports System.Windows.Forms

Public Class RecentFileList
    Private m_files As New List(Of String)
    Private m_maxMRU As Integer = 4
    Private m_menu As MenuItem
    Private m_lastitem As MenuItem
    Private m_toolMenu As ToolStripMenuItem
    Private m_toollastitem As ToolStripMenuItem

    ''' <summary>
    ''' Key under which the list can be kept in the settings store.
    ''' </summary>
    Public Shared ReadOnly DefaultSettingsName As Evdavik.SettingsKey(Of RecentFileList) = "MRU"

    Public Event FileClick(ByVal filename As String)

    ''' <summary>
    ''' Liste der letzten Items
    ''' </summary>
    Public Property MRU() As String()
        Get
            Return m_files.ToArray
        End Get
        Set(ByVal value As String())
            m_files.Clear()
            ' Empty strings are skipped; the setter neither trims to maxfiles nor rebuilds the
            ' menu, so the menu shows the new list only after the next AddFile or initmenu call.
            For Each s In value
                If s <> "" Then
                    m_files.Add(s)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Maximale Zahl der anzuzeigenden Files in der MRU-Liste
    ''' </summary>
    ''' <exception cref="ArgumentOutOfRangeException"></exception>
    Public Property maxfiles() As Integer
        Get
            Return m_maxMRU
        End Get
        Set(ByVal value As Integer)
            ' Values above 10 and the current value are ignored. With six files and a new value of
            ' 4, RemoveRange(4, 2) keeps the first four, and only then is the menu rebuilt.
            If (value <= 10) And value <> m_maxMRU Then
                m_maxMRU = value
                If m_files.Count > value Then
                    m_files.RemoveRange(value, m_files.Count - value)
                    initmenu()
                End If
            End If
        End Set
    End Property

    Public Sub AddFile(ByVal file As String)
        ' Removing an equal path first moves a reopened file to the front instead of listing it
        ' twice: with max 4, [a,b,c,d] plus c gives [c,a,b,d], and then plus e gives [e,c,a,b].
        m_files.Remove(file)
        m_files.Insert(0, file)
        If m_files.Count > maxfiles Then
            m_files.RemoveRange(maxfiles, m_files.Count - maxfiles)
        End If
        initmenu()
    End Sub

    ''' <summary>
    ''' The caller's menu must not hold other items after lastitem, because each rebuild deletes
    ''' everything below it.
    ''' </summary>
    Public Sub initmenu(ByVal menu As MenuItem, ByVal lastitem As MenuItem)
        m_menu = menu
        m_lastitem = lastitem
        initmenu()
    End Sub

    Public Sub initmenu(ByVal menu As ToolStripMenuItem, ByVal lastitem As ToolStripMenuItem)
        m_toolMenu = menu
        m_toollastitem = lastitem
        initmenu()
    End Sub

    ''' <summary>
    ''' When a classic menu is set, the tool strip menu is not refreshed.
    ''' </summary>
    Protected Sub initmenu()
        If m_menu Is Nothing Then
            inittoolmenu()
            Return
        End If

        initoldmenu()
    End Sub

    Protected Sub initoldmenu()
        If m_menu Is Nothing Or m_lastitem Is Nothing Then
            Return
        End If

        Dim index As Integer = m_menu.MenuItems.IndexOf(m_lastitem)
        If index < 0 Then
            Throw New InvalidOperationException("Invalid last menuitem specified")
        End If
        index += 1
        'remove all existing sub items
        While m_menu.MenuItems.Count > index
            m_menu.MenuItems.RemoveAt(index)
        End While

        'Wenns noch Einträge gibt
        If m_files.Count > 0 Then
            'Einträge, die nicht mehr existieren, löschen
            Dim remitems As New List(Of String)
            ' The missing paths are collected first and removed afterwards, because removing from
            ' m_files while enumerating it would throw. They leave the stored list itself, not
            ' only the menu.
            For Each file In m_files
                If Not (New System.IO.FileInfo(file)).Exists Then
                    remitems.Add(file)
                End If
            Next
            For Each filename In remitems
                m_files.Remove(filename)
            Next
        End If

        If m_files.Count > 0 Then
            m_menu.MenuItems.Add(New MenuItem("-"))
            For i As Integer = 0 To m_files.Count - 1
                ' The "&n " prefix gives each entry a keyboard mnemonic, and MRU_Click depends on
                ' this text format.
                Dim item As New MenuItem(String.Format("&{0} {1}", i + 1, m_files.Item(i)))
                m_menu.MenuItems.Add(item)
                AddHandler item.Click, AddressOf Me.MRU_Click
            Next
        End If
    End Sub

    Protected Sub inittoolmenu()
        If m_toolMenu Is Nothing Or m_toollastitem Is Nothing Then
            Return
        End If

        Dim index As Integer = m_toolMenu.DropDownItems.IndexOf(m_toollastitem)
        If index < 0 Then
            Throw New InvalidOperationException("Invalid last menuitem specified")
        End If
        index += 1
        'remove all existing sub items
        While m_toolMenu.DropDownItems.Count > index
            m_toolMenu.DropDownItems.RemoveAt(index)
        End While

        'Wenns noch Einträge gibt
        If m_files.Count > 0 Then
            'Einträge, die nicht mehr existieren, löschen
            Dim remitems As New List(Of String)
            For Each file In m_files
                If Not (New System.IO.FileInfo(file)).Exists Then
                    remitems.Add(file)
                End If
            Next
            For Each filename In remitems
                m_files.Remove(filename)
            Next
        End If

        If m_files.Count > 0 Then
            m_toolMenu.DropDownItems.Add(New ToolStripSeparator)
            For i As Integer = 0 To m_files.Count - 1
                Dim item As New ToolStripMenuItem(String.Format("&{0} {1}", i + 1, m_files.Item(i)))
                m_toolMenu.DropDownItems.Add(item)
                AddHandler item.Click, AddressOf Me.MRU_Click
            Next
        End If
    End Sub

    Private Sub MRU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TypeOf sender Is MenuItem Then
            ' Substring(3) cuts the prefix, and Trim handles two-digit numbers: "&1 a.txt" gives
            ' "a.txt", and "&10 a.txt" gives " a.txt", which trims to "a.txt".
            RaiseEvent FileClick(DirectCast(sender, MenuItem).Text.Substring(3).Trim)
        Else
            RaiseEvent FileClick(DirectCast(sender, ToolStripMenuItem).Text.Substring(3).Trim)
        End If
    End Sub

    Public Function MostRecent() As String
        If m_files.Count = 0 Then
            Return Nothing
        Else
            Return m_files(0)
        End If
    End Function

End Class
