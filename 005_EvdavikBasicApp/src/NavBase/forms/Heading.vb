' Header control that shows an application name, the current node's heading and info text, a
' clickable ancestor path and a home image. Its look (base color, text color, strip image, default
' home image) lives in shared properties, and each setter raises a shared event that every
' constructed Heading handles to restyle itself. Each instance subscribes to those shared events
' in its constructor and unsubscribes when disposed. Updateheading fills the path and remembers
' the node, which path clicks then use for navigation.
Imports Evdavik.BasicApp
Imports NavBase
Imports Evdavik.BaseCtrl
Imports Evdavik.Controls
Imports Evdavik.Infrastructure.Attributes
Imports System.ComponentModel
Imports Evdavik.Nodes

Namespace Global.NavBase.forms

    Public Class Heading

        Public Shadows Event Home()

        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            HomeImage = m_HomeImage
            ' ImageStrip is shared and stays Nothing until someone assigns it.
            Strip.ImageStrip = ImageStrip 'Default
            ' These handlers carry later changes of the shared appearance settings to this
            ' instance; the shared events hold a reference to it until they are removed on
            ' Disposed.
            AddHandler BaseColorChanged, AddressOf OnBaseColorChanged
            AddHandler ImageStripChanged, AddressOf OnImageStripChanged
            AddHandler HomeImageChanged, AddressOf OnHomeImageChanged
            AddHandler PathControl1.PathClicked, AddressOf OnPathClicked
            AddHandler HomeBox.Click, AddressOf PictureBoxDefault_Click
            AddHandler Me.Disposed, AddressOf OnHeadingDisposed
        End Sub

        Private Sub OnHeadingDisposed(sender As Object, e As EventArgs)
            RemoveHandler BaseColorChanged, AddressOf OnBaseColorChanged
            RemoveHandler ImageStripChanged, AddressOf OnImageStripChanged
            RemoveHandler HomeImageChanged, AddressOf OnHomeImageChanged
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Property apptitle As String
            Get
                Return Strip.AppName
            End Get
            Set
                Strip.AppName = Value
            End Set
        End Property

        ''' <summary>
        ''' Node last passed to Updateheading; OnPathClicked navigates through it, so it is Nothing
        ''' before the first update or after an update with Nothing.
        ''' </summary>
        Private m_crn As FormNode
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Property HomeImage As Image
            Get
                Return HomeBox.Image
            End Get
            Set(Value As Image)
                ' Nothing falls back to the shared DefaultHomeImage; if that is also Nothing, the
                ' box ends up hidden by the next step.
                If Value Is Nothing Then
                    HomeBox.Image = DefaultHomeImage
                Else
                    HomeBox.Image = Value
                End If
                HomeBox.Visible = (HomeBox.Image IsNot Nothing)
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Property heading As String
            Get
                Return Strip.HeaderText
            End Get
            Set
                Strip.HeaderText = Value
            End Set
        End Property


        Private Sub PictureBoxDefault_Click(sender As Object, e As EventArgs)
            ' Shadows hides any inherited member named Home, so listeners must handle this event
            ' on a Heading reference.
            RaiseEvent Home()
        End Sub


        Public Sub Updateheading(crn As FormNode, doc As Evdavik.Documents.IDocument)
            Dim lpath As New List(Of KeyValuePair(Of String, NodeID))

            ' With no node the heading and info text are cleared and the path list stays empty, so
            ' SetItems receives no items.
            If crn Is Nothing Then
                heading = ""
                hinweistext.Text = ""
            Else
                heading = crn.heading()

                Dim myInfo As String = crn.InfoText

                hinweistext.Text = myInfo
                Dim myparent As FormNode = crn

                'knoten aufbereiten
                Do
                    ' Walks up to the root, inserting each ancestor at index 0 so the list ends
                    ' root-first: for C under B under A it becomes [A, B], and C itself is left
                    ' out. Every ancestor must be a FormNode, or CType throws.
                    myparent = CType(myparent.Parent, FormNode)
                    If myparent IsNot Nothing Then lpath.Insert(0, New KeyValuePair(Of String, NodeID)(myparent.Text, myparent.NodeUniqueID))
                Loop Until myparent Is Nothing
            End If

            '/knoten aufbereiten
            hinweistext.Visible = (hinweistext.Text <> "")
            PathControl1.SetItems(lpath)
            ' Stored after the path is built so clicks resolve against the node now shown.
            m_crn = crn
        End Sub

#Region "Change Color"

        Public Shared Event BaseColorChanged()

        Private Shared m_BaseColor As Color = Color.FromArgb(49, 44, 129)

        <ExternalSwitch("Header Hintergrundfarbe")>
        Public Shared Property BaseColor As Color
            Get
                Return m_BaseColor
            End Get
            Set(Value As Color)
                ' Raises the event even when the value is unchanged, restyling every instance.
                m_BaseColor = Value
                RaiseEvent BaseColorChanged()
            End Set
        End Property

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' A header created after a color was set never saw that event, so the current shared
            ' colors are applied here.
            OnBaseColorChanged()
            hinweistext.BackColor = BaseColors.LightestBackground
            BackColor = BaseColors.LighterBackground
        End Sub

        Protected Sub OnBaseColorChanged()
            Strip.AppNameForeground = BaseColor
            Strip.BackColor = BaseColor
            Strip.HeaderForeground = HeaderTextColor
            PathControl1.BackColor = BaseColor
            PathControl1.ForeColor = HeaderTextColor
            ' Equal colors would make the path text invisible, so it falls back to black; the
            ' strip header keeps HeaderTextColor.
            If HeaderTextColor = BaseColor Then PathControl1.ForeColor = Color.Black
        End Sub

        Private Shared m_TextColor As Color = Color.White

        <ExternalSwitch("Header Textfarbe")>
        Public Shared Property HeaderTextColor As Color
            Get
                Return m_TextColor
            End Get
            Set(Value As Color)
                m_TextColor = Value
                ' Shares BaseColorChanged so one handler restyles both colors.
                RaiseEvent BaseColorChanged()
            End Set
        End Property

#End Region


#Region "Strip-Image"

        Public Shared Event ImageStripChanged()

        Private Shared m_ImageStrip As Image

        <ExternalSwitch("Header Strip-Image")>
        Public Shared Property ImageStrip As Image
            Get
                Return m_ImageStrip
            End Get
            Set(Value As Image) '--- da Property haeder
                m_ImageStrip = Value
                RaiseEvent ImageStripChanged()
            End Set
        End Property
        Protected Sub OnImageStripChanged()
            ' Copies the shared image into the strip, including Nothing.
            Strip.ImageStrip = m_ImageStrip
        End Sub


#End Region

#Region "Homeimage"

        Protected Sub OnHomeImageChanged()
            ' Reruns the HomeImage setter with the new default, replacing any image set on this
            ' instance.
            HomeImage = m_HomeImage
        End Sub

        Public Shared Event HomeImageChanged()

        Private Shared m_HomeImage As Image

        <ExternalSwitch("Header Home-Image")>
        Public Shared Property DefaultHomeImage As Image
            Get
                Return m_HomeImage
            End Get
            Set(Value As Image)
                m_HomeImage = Value
                RaiseEvent HomeImageChanged()
            End Set
        End Property

#End Region


        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            ' Forces a repaint after every layout pass.
            Invalidate()
        End Sub


        Protected Sub OnPathClicked(sender As Object, target As NodeID)
            ' Navigates by the clicked node's name; ignored while no node is stored.
            If m_crn IsNot Nothing Then m_crn.GotoNode(target.name)
        End Sub
    End Class
End Namespace
