' Connects a help file to the application's help commands and to context help for tree nodes.
' AddCommands registers the three Cmd handlers with a CommandAgent and keeps it in m_agent, so
' later assignments to helpfile can switch them on or off; setting helpfile before or after
' AddCommands gives the same result. Every display goes through Help.ShowHelp on
' NavBase.Program.MainWindow and does nothing while the path is empty.
Imports Evdavik.Commands
Imports Evdavik.BaseCtrl

''' <summary>
''' Help manager that works also with IHelpPage and HelpAttribute
''' </summary>
Public Class HelpManager

   ''' <summary> Gets or Sets the path to the helpfile. When set, enables the agents commands </summary>
   ''' <value>filepath</value>
   Public Property helpfile As String
      Get
         Return m_helpfile
      End Get
      Set(ByVal value As String)
         m_helpfile = value

         ' Before AddCommands there is no agent and only the path is stored; AddCommands applies
         ' it later.
         If Not m_agent Is Nothing Then
            m_agent("HelpIndex").Enabled = Not String.IsNullOrEmpty(value)
            m_agent("HelpSearch").Enabled = Not String.IsNullOrEmpty(value)
            m_agent("HelpContents").Enabled = Not String.IsNullOrEmpty(value)
         End If
      End Set
   End Property
   Private m_helpfile As String

   Public Sub AddCommands(ByVal agent As CommandAgent)
      m_agent = agent
      agent.SetCommand("HelpIndex", AddressOf CmdHelpIndex)
      agent.SetCommand("HelpSearch", AddressOf CmdHelpSearch)
      agent.SetCommand("HelpContents", AddressOf CmdHelpContents)

      ' Applies the path already set, so an unset or empty helpfile leaves all three commands
      ' disabled.
      m_agent("HelpIndex").Enabled = Not String.IsNullOrEmpty(helpfile)
      m_agent("HelpSearch").Enabled = Not String.IsNullOrEmpty(helpfile)
      m_agent("HelpContents").Enabled = Not String.IsNullOrEmpty(helpfile)
   End Sub

   ''' <summary>
   ''' shows the main help and its Table of Contents
   ''' </summary>
   Public Sub CmdHelpContents(ByVal sender As Object, ByVal e As System.EventArgs)
      If Not String.IsNullOrEmpty(m_helpfile) Then
         Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile)
      End If
   End Sub

   ''' <summary>
   ''' shows the main helpfile's index
   ''' </summary>
   Public Sub CmdHelpIndex(ByVal sender As Object, ByVal e As System.EventArgs)
      If Not String.IsNullOrEmpty(m_helpfile) Then
         Help.ShowHelpIndex(NavBase.Program.MainWindow, m_helpfile)
      End If
   End Sub

   ''' <summary>
   ''' shows the search window of the main helpfile
   ''' </summary>
   Public Sub CmdHelpSearch(ByVal sender As Object, ByVal e As System.EventArgs)
      If m_helpfile <> "" Then
         Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, HelpNavigator.Find, "")
      End If
   End Sub

   ''' <summary>
   ''' Looks up a page for the selected node in order: the node's IHelpPage indexer with an empty
   ''' key, then a HelpAttribute on the node's type, then the node's text as a help keyword.
   ''' </summary>
   Public Sub OnTreeViewHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
      Dim node As TreeNode = Nothing
      Dim page As String = Nothing
      If TypeOf (sender) Is TreeView Then
         node = CType(sender, TreeView).SelectedNode
         If TypeOf (node) Is IHelpPage Then
            page = CType(node, IHelpPage)(String.Empty)
            If Not String.IsNullOrEmpty(page) Then
               Me.ContextHelp(page)
            End If
            ' Handled is set even when the page is empty, and the attribute and keyword steps
            ' below still run.
            hlpevent.Handled = True
         End If
      End If

      If TypeOf (sender) Is PagedFrameWindow Then
         node = CType(sender, PagedFrameWindow).TreeView1.SelectedNode
         If TypeOf (node) Is IHelpPage Then
            page = CType(node, IHelpPage)(String.Empty)
            If Not String.IsNullOrEmpty(page) Then
               Me.ContextHelp(page)
            End If
            hlpevent.Handled = True
         End If
      End If

      ' Ends here for senders that are neither a TreeView nor a PagedFrameWindow, or that have no
      ' selected node.
      If node Is Nothing Then Return

      If String.IsNullOrEmpty(page) Then
         ' Only attributes declared on the node's own type count because inherit is False; the
         ' first one supplies the url.
         Dim attrs As Attribute() = CType(node.GetType.GetCustomAttributes(GetType(HelpAttribute), False), Attribute())
         If attrs.Length > 0 Then
            page = CType(attrs(0), HelpAttribute).url
            Me.ContextHelp(page)
            hlpevent.Handled = True
         End If
      End If

      If String.IsNullOrEmpty(page) Then
         ' Handled is left unchanged on this path.
         Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, node.Text)
      End If
   End Sub

   Public Sub ContextHelp(ByVal page As String)
      If m_helpfile <> "" Then
         If Not String.IsNullOrEmpty(page) Then
            ' With a page, the table of contents is opened at that page first and then the topic
            ' itself is shown; without one, the contents view and then the main help are opened.
            Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, HelpNavigator.TableOfContents, page)
            Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, HelpNavigator.Topic, page)
         Else
            Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, HelpNavigator.TableOfContents)
            Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile)
         End If
      End If
   End Sub

   Protected m_agent As CommandAgent
End Class
