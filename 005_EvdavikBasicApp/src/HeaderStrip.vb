' A user control that paints a header band: a stretched background image, the application name
' right-aligned at the top, and the header text at the left. Property setters store values in
' protected fields that OnPaint reads. The image, text and name setters request a repaint, while
' the colour setters take effect only at the next repaint. Custom drawing is skipped in the
' designer.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Public Class HeaderStrip

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Protected m_ImageStrip As Image
    Protected m_HeaderText As String
    Protected m_HeaderForeground As Color
    Protected m_AppName As String
    Protected m_AppNameForeground As Color
    ''' <summary>
    ''' The order of painting matters: the image is drawn first as the backdrop, then the name and
    ''' the header text over it. Fonts and brushes are created and disposed on each paint.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        If Me.DesignMode Then Exit Sub

        If m_ImageStrip IsNot Nothing Then
            e.Graphics.DrawImage(m_ImageStrip, Me.ClientRectangle)
        End If
        If Not String.IsNullOrEmpty(AppName) Then
            Using fnt As New Font("Verdana", 8.25!, FontStyle.Bold), br As New SolidBrush(m_AppNameForeground)
                Dim size As SizeF = e.Graphics.MeasureString(AppName, fnt)
                ' Right-aligns the name with a 5-pixel gap: a strip 400 pixels wide and a name 80
                ' pixels wide put the text at x=315.
                e.Graphics.DrawString(AppName, fnt, br, Me.ClientSize.Width - size.Width - 5, 0)
            End Using
        End If

        Using fnt As New Font("Verdana", 10.0!, FontStyle.Bold), br As New SolidBrush(m_HeaderForeground)
            e.Graphics.DrawString(m_HeaderText, fnt, br, 16, 16)
        End Using
    End Sub
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ImageStrip() As Image
        Get
            Return m_ImageStrip
        End Get
        Set(ByVal Value As Image)
            m_ImageStrip = Value
            ' Keeps the strip at least as tall as the image, so a 48-pixel-high image gives a
            ' 60x48 minimum; clearing the image leaves the old minimum in place.
            If Value IsNot Nothing Then MinimumSize = New Size(60, Value.Height)
            Invalidate()
        End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property HeaderText() As String
        Get
            Return m_HeaderText
        End Get
        Set(ByVal Value As String)
            m_HeaderText = Value
            Invalidate()
        End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property HeaderForeground() As Color
        Get
            Return m_HeaderForeground
        End Get
        Set(ByVal Value As Color)
            m_HeaderForeground = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property AppNameForeground() As Color
        Get
            Return m_AppNameForeground
        End Get
        Set(ByVal Value As Color)
            m_AppNameForeground = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property AppName() As String
        Get
            ' An unset or empty name falls back to the program-wide name, so assigning an empty
            ' string restores the default.
            Return If(m_AppName Is Nothing OrElse m_AppName = "", NavBase.Program.AppName, m_AppName)
        End Get
        Set(ByVal Value As String)
            m_AppName = Value
            Invalidate()
        End Set
    End Property

End Class
