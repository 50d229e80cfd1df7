' Stores a form's window state and normal-state bounds in a form that XML can serialize. Only
' state and the four public integer fields are written, since location and size are XmlIgnore
' views over those fields. Save and Apply touch the bounds only in the Normal state, so a
' maximized window keeps its last normal position.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Serialization

<XmlRoot("Window")>
Public Class WindowOptions
    Public Shared ReadOnly DefaultSettingsName As SettingsKey(Of WindowOptions) = "Window"
    Public Sub New()
        _wstate = FormWindowState.Normal
        left = -1
        top = -1
        width = 780
        height = 580
    End Sub

    ''' <summary>
    ''' Bounds stay zero here if the form is not in the Normal state.
    ''' </summary>
    Public Sub New(Form As Form)
        Me.Save(Form)
    End Sub

    <XmlIgnore>
    Public Property location As Point
        Get
            Return New Point(left, top)
        End Get
        Set(value As Point)
            left = value.X
            top = value.Y
        End Set
    End Property

    <XmlIgnore>
    Public Property size As Size
        Get
            Return New Size(width, height)
        End Get
        Set(value As Size)
            width = value.Width
            height = value.Height
        End Set
    End Property

    Dim _wstate As FormWindowState
    Public Property state As FormWindowState
        Get
            Return _wstate
        End Get
        Set(value As FormWindowState)
            _wstate = value
        End Set
    End Property

    Public left As Integer
    Public top As Integer
    Public width As Integer
    Public height As Integer


    Public Sub Save(form As Form)
        state = form.WindowState
        If state = FormWindowState.Normal Then
            location = form.Location
            size = form.Size
        End If
    End Sub

    Public Sub Apply(form As Form)
        ' The state is set before the bounds, so a restored Normal window gets the stored position
        ' and size.
        form.WindowState = state
        If state = FormWindowState.Normal Then
            form.Location = location
            form.Size = size
        End If
    End Sub
End Class
