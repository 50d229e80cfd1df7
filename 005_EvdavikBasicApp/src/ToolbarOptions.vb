' XML-serializable toolbar settings with root "Toolbar". Once bound by initialize to a ToolBar,
' its two image lists and its button labels, the settings push each change straight to the
' toolbar. Before binding, the setters only store values. initialize then replays them onto the
' toolbar.
Imports System.Xml.Serialization
Imports System.Windows.Forms

''' <summary>
''' Klasse, enthält Einstellungen für die Sichtbarkeit der ToolBar
''' </summary>
<XmlRoot("Toolbar")> _
Public Class ToolbarOptions

    ''' <summary>
    ''' Toolbar des Formulars
    ''' </summary>
    Private toolbar As ToolBar
    Private smallicons As ImageList
    Private largeicons As ImageList
    ''' <summary>
    ''' Button labels indexed by each button's ImageIndex.
    ''' </summary>
    Private items() As String

    ''' <summary>
    ''' Username zur benutzung im Settingsobject, wenn mehrere verschiedene Einstellungen gespeichert werden sollen
    ''' </summary>
    Public Const DefaultSettingsName As String = "Toolbar"

    Public Sub initialize(ByVal toolbar As ToolBar, ByVal smallicons As ImageList, ByVal largeicons As ImageList, ByVal items() As String)
        Me.toolbar = toolbar
        Me.smallicons = smallicons
        Me.largeicons = largeicons
        Me.items = items
        ' Replaying through the setters lets values that were set or deserialized before binding
        ' take effect on the toolbar.
        Me.Visible = _visible
        Me.UseLargeIcons = _largeicons
        Me.TextAlign = _textalign
    End Sub

    Private _visible As Boolean = True
    ''' <summary>
    ''' Ist die Toolbar sichtbar?
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)
            _visible = Value
            If Not toolbar Is Nothing Then
                toolbar.Visible = Value
            End If
        End Set
    End Property


    Private _largeicons As Boolean = False
    ''' <summary>
    ''' Sollen große Icons verwendungt werden
    ''' </summary>
    Public Property UseLargeIcons() As Boolean
        Get
            Return _largeicons
        End Get
        Set(ByVal Value As Boolean)
            _largeicons = Value
            If Not toolbar Is Nothing Then
                If Value Then
                    toolbar.ImageList = largeicons
                Else
                    toolbar.ImageList = smallicons
                End If
                ' Forces a new layout so the buttons adopt the new image size.
                toolbar.PerformLayout()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts at -1. The getter reports it as 0, and the constructor sets it to 2.
    ''' </summary>
    Private _textalign As Integer = -1
    ''' <summary>
    ''' Einstellung, ob Textbeschriftungen angezeigt werden sollen
    ''' 0 = keine Beschriftungen, nur tooltips
    ''' 1 = Toolbars wie der Browser
    ''' 2 = Toolbars wie VS.Net
    ''' </summary>
    Public Property TextAlign() As Integer
        Get
            Return Math.Max(0, _textalign)
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values fall back to 0; for example, 5 becomes 0.
            If Value > 2 Or Value < 0 Then
                Value = 0
            End If
            If Not toolbar Is Nothing Then
                If Value = 2 Then
                    toolbar.TextAlign = ToolBarTextAlign.Underneath
                Else
                    toolbar.TextAlign = ToolBarTextAlign.Right
                End If

                ' Mode 0 clears the text of buttons that have an image and shows tooltips instead;
                ' buttons with ImageIndex below zero keep their text.
                If Value = 0 Then
                    For Each item As ToolBarButton In toolbar.Buttons
                        If item.ImageIndex >= 0 Then
                            item.Text = String.Empty
                        End If
                    Next
                    toolbar.TextAlign = ToolBarTextAlign.Underneath
                    toolbar.ShowToolTips = True
                Else
                    For Each item As ToolBarButton In toolbar.Buttons
                        If item.ImageIndex >= 0 Then
                            ' items needs an entry at every ImageIndex that a button uses.
                            item.Text = items(item.ImageIndex)
                        End If
                    Next
                    toolbar.ShowToolTips = False
                    ' The final alignment: 1 puts labels underneath the icons, and 2 puts them to
                    ' the right.
                    If Value = 1 Then
                        toolbar.TextAlign = ToolBarTextAlign.Underneath
                    Else
                        toolbar.TextAlign = ToolBarTextAlign.Right
                    End If
                End If
            End If
            _textalign = Value
        End Set
    End Property

    Public Sub New()
        ' Goes through the setter so a new instance starts in mode 2.
        TextAlign = 2
    End Sub

End Class
