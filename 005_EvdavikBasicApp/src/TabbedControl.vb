' A tab page that either wraps a ready user control at once or holds an options page creator and
' builds its control only when OnTabFirstSelected is called. For creator-backed pages, the caption
' is the creator's text passed through the translator and refreshed on culture changes after
' registering with ResourceCulture.
Imports System.Windows.Forms
Imports Evdavik.Basics

Public Class TabbedControl
    Inherits TabPage
    Implements ICultureChanged

    Private PageCreator As Evdavik.Documents.IOptionsCreator

#Region " Wenn ein Control eingebettet werden soll "

    Public Sub New(ByVal ctrl As UserControl)
        MyBase.New()
        InitializeComponent()
        ctrl.Dock = DockStyle.Fill
        Me.Size = ctrl.Size
        Me.Text = ctrl.Text
        ' The tab caption keeps following the embedded control's text.
        AddHandler ctrl.TextChanged, AddressOf Me.OnControlTextChanged
        Me.Controls.Add(ctrl)

        ResourceCulture.Handle(Me)
    End Sub

    Public Sub New(ByVal PageCreator As Evdavik.Documents.IOptionsCreator)
        MyBase.New()
        Me.PageCreator = PageCreator
        ResourceCulture.Handle(Me)
        ' Called directly so the caption is set before any culture change occurs.
        OnCultureChanged()
    End Sub
#End Region

    Private Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        If Not PageCreator Is Nothing Then
            Text = Central.Instance.Get(Of ILocalizeString)(Sole.Translator)(PageCreator.Text)
        End If
    End Sub

    Public Sub OnTabFirstSelected(ByVal form As Evdavik.Documents.IFormOptions, ByVal doc As Evdavik.Documents.IDocument)
        If Not PageCreator Is Nothing Then
            Try
                ' Each call creates and adds another control. If creation throws, the error is
                ' reported and the tab stays empty with its caption.
                Dim ctrl As Control = PageCreator.CreateControl(form, doc)
                ctrl.Dock = DockStyle.Fill
                Me.Size = ctrl.Size
                Me.Controls.Add(ctrl)
            Catch ex As Exception
                Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(New InvalidOperationException(String.Format("OptionsPage {0} konnte nicht erstellt werden ", Me.Text), ex))
            End Try
        End If
    End Sub

#Region " Verschtenbahnhof "
    Protected Sub OnControlTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Text = CType(sender, Control).Text
    End Sub

    Protected Overloads Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
    End Sub
#End Region

End Class
