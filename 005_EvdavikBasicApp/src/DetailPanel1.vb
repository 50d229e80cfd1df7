' Shows one FormNode's control at a time below an optional heading, and answers F1 help requests
' for whatever control has focus. The current property is the single switch point: it deactivates
' the old node, swaps the hosted control inside TableLayoutPanel1 only when the control actually
' changes, and then activates the new node. The help handler walks down to the focused control,
' then up through its parents to find a help URL, and hands that URL to the program's help
' service. PaintToGraphic renders the panel and its direct children onto an external Graphics.
Imports NavBase
Imports Evdavik
Imports Evdavik.Nodes

Public Class DetailPanel1
    Private usefullscreen As Boolean = True
    Private formheading As Windows.Forms.Control
    Public Sub New(formheading As Windows.Forms.Control, program As Program)
        MyBase.New
        InitializeComponent()
        Me.formheading = formheading
        m_program = program
        ' The heading is added before any node control, so it takes the first free cell of the
        ' table layout and the content goes after it.
        If formheading IsNot Nothing Then
            formheading.Margin = Windows.Forms.Padding.Empty
            formheading.Anchor = Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right
            TableLayoutPanel1.Controls.Add(formheading)
        End If
        DoubleBuffered = True
    End Sub

#Region "Current"
    Private m_currentnode As FormNode
    Private m_currentcontrol As Windows.Forms.Control
    Dim m_program As Program
    Public Property current() As FormNode
        Get
            Return m_currentnode
        End Get
        Set(value As FormNode)
            If m_currentnode IsNot Nothing Then m_currentnode.Deactivate()
            m_currentnode = value

            ' Layout work is skipped when the new node reuses the control already shown.
            ' Activation on the last line still runs in that case.
            If m_currentnode Is Nothing OrElse _
               Not Object.ReferenceEquals(m_currentnode.control, m_currentcontrol) Then

                Try
                    Me.SuspendLayout()
                    If m_currentcontrol IsNot Nothing Then
                        TableLayoutPanel1.Controls.Remove(m_currentcontrol)
                        m_currentcontrol = Nothing
                    End If

                    If Not (IsNothing(m_currentnode)) AndAlso Not (IsNothing(m_currentnode.control)) Then
                        Dim ctrl = m_currentnode.control
                        ctrl.SuspendLayout()
                        ctrl.Anchor = Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right Or Windows.Forms.AnchorStyles.Bottom
                        ctrl.Margin = Windows.Forms.Padding.Empty
                        ctrl.TabIndex = 0
                        ctrl.Location = New Point(0, 0)
                        ctrl.Dock = Windows.Forms.DockStyle.None
                        m_currentcontrol = ctrl
                        ctrl.ResumeLayout(True)
                        TableLayoutPanel1.Controls.Add(ctrl)
                    End If

                Catch ex As Exception
                    ' A failed swap is reported, not thrown, so the new node is still activated
                    ' below. m_currentcontrol may then be Nothing.
                    Central.Instance.Get(Sole.ErrorHandler).ReportError(ex)
                Finally
                    ' This runs in Finally so the SuspendLayout above is always balanced, even on
                    ' failure.
                    Me.ResumeLayout(False)
                End Try
            End If
            If m_currentnode IsNot Nothing Then m_currentnode.Activate()
        End Set
    End Property

    Public Sub SetFullScreen(fullscreen As Boolean)
        usefullscreen = fullscreen
    End Sub
#End Region

#Region "Help"
    Private Sub DetailPanel_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles MyBase.HelpRequested
        Dim current As Windows.Forms.Control
        Dim found As Windows.Forms.Control
        Dim helpurl As String
        current = Me
        ' This goes down one level per pass through children that contain focus. It stops at the
        ' child that has focus itself, or when no child at that level contains focus.
        While current.ContainsFocus
            Dim previous As Windows.Forms.Control = current
            For Each child As Windows.Forms.Control In current.Controls
                If child.ContainsFocus Then
                    If (child.Focused) Then
                        found = child
                        Exit While
                    Else
                        current = child
                        child = Nothing
                    End If
                End If
            Next
            If current Is previous Then Exit While
        End While
        If Not (IsNothing(found)) Then
            current = found
            Dim attributes As Object() = New Object() {}
            ' This climbs parents until a control's type carries HelpAttribute or an IHelpPage
            ' returns a URL. On exit, found is the last control visited, not the focused one.
            While Not (current Is Nothing) And attributes.Length = 0 And helpurl = ""
                found = current
                If TypeOf found Is Evdavik.BaseCtrl.IHelpPage Then
                    helpurl = CType(found, Evdavik.BaseCtrl.IHelpPage)(String.Empty)
                End If
                attributes = current.GetType().GetCustomAttributes(GetType(HelpAttribute), False)
                current = current.Parent
            End While
            If helpurl = "" AndAlso attributes.Length <> 0 Then
                Dim found2 As Object
                Dim defaulthelpurl As String = vbNullString
                ' An attribute whose control matches found.Name wins at once. One with an empty
                ' control acts as the fallback. For example, a focused TextBox inside a user
                ' control marked Help(control="", url=u) stops the climb at the user control and
                ' yields u.
                For Each found2 In attributes
                    If CType(found2, HelpAttribute).control = found.Name Then
                        helpurl = CType(found2, HelpAttribute).url
                        Exit For
                    ElseIf CType(found2, HelpAttribute).control = "" Then
                        defaulthelpurl = CType(found2, HelpAttribute).url
                    End If
                Next
                If helpurl = "" Then helpurl = defaulthelpurl
            End If
            m_program.Help.ContextHelp(helpurl)
            hlpevent.Handled = True
        End If
    End Sub
#End Region

    Public Sub PaintToGraphic(g As Drawing.Graphics, clipRect As Drawing.Rectangle)
        Dim pe As New Windows.Forms.PaintEventArgs(g, clipRect)
        OnPaintBackground(pe)
        OnPaint(pe)
        ' This paints into the same Graphics and clip rectangle for the panel and for each direct
        ' child. Grandchildren are not painted separately here.
        InvokePaint(Me, pe)
        For Each ctrl As Windows.Forms.Control In Me.Controls
            InvokePaint(ctrl, pe)
        Next
    End Sub

End Class
