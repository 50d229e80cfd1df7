' A user control that edits ToolbarOptions: visibility, large icons and the text label mode. A
' definition registered as "ToolPage" creates it. The definition loads the stored options, or
' fresh defaults, and hands them to the page through TBO, which fills the controls. On apply, the
' page writes the controls back into that object, and the definition stores it in the settings
' again.
Imports System.Windows.Forms
Imports Evdavik.Infrastructure.Attributes

Public Class ToolPage
    Inherits System.Windows.Forms.UserControl

    Protected tboptions As ToolbarOptions

    Public Sub New(ByVal form As Evdavik.Documents.IFormOptions)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim loc = Central.Instance.Get(Of ILocalizeString)(Sole.Translator)
        ShowToolbar.Text = loc("TP.Toolbar")
        LargeIcons.Text = loc("TP.BigIcons")
        'Add any initialization after the InitializeComponent() call
        GroupBox1.Text = loc("TP.Description")
        ' The item order matches TextAlign values 0, 1 and 2, so SelectedIndex maps straight onto
        ' them.
        ToolbarTextAlign.Items.AddRange(New Object() {loc("TP.Description0"), loc("TP.Description1"), loc("TP.Description2")})

        Me.Text = loc("TP.Caption")

        ' This handler subscribes before CreatePage adds its save handler, so on apply the
        ' controls are copied into the options before they are stored.
        AddHandler form.ApplyClicked, AddressOf Me.OnApply


    End Sub

    Public Sub OnApply(ByVal bOK As Boolean)
        If Not tboptions Is Nothing Then
            tboptions.Visible = ShowToolbar.Checked
            tboptions.UseLargeIcons = LargeIcons.Checked
            ' A SelectedIndex of -1 (nothing chosen) becomes 0 through the TextAlign setter.
            tboptions.TextAlign = ToolbarTextAlign.SelectedIndex
        End If
    End Sub

    Public Property TBO() As ToolbarOptions
        Get
            Return tboptions
        End Get
        Set(ByVal Value As ToolbarOptions)
            tboptions = Value
            If Not Value Is Nothing Then
                ShowToolbar.Checked = tboptions.Visible
                LargeIcons.Checked = tboptions.UseLargeIcons
                ToolbarTextAlign.SelectedIndex = tboptions.TextAlign
            End If
        End Set
    End Property

End Class

<OptionsPageAttribute("ToolPage", "Werkzeugleiste-Einstellungen")> _
Public Class ToolPageDefinition
    Inherits OptionsPageDefinition

    Public Sub New()
        MyBase.New("ToolPage", "TP.Caption")
    End Sub

    Public Overrides Function CreatePage(ByVal form As Evdavik.Documents.IFormOptions, ByVal doc As Evdavik.Documents.IDocument) As System.Windows.Forms.UserControl
        ' The page shows the stored toolbar options and stores them again on apply.
        Dim settings = Central.Instance.Get(Sole.Settings)
        ' Stored options are used when present; otherwise defaults apply: visible, small icons and
        ' TextAlign 2.
        Dim page As New ToolPage(form) With {.TBO = If(settings.Get(Of ToolbarOptions)(ToolbarOptions.DefaultSettingsName), New ToolbarOptions)}
        AddHandler form.ApplyClicked, Sub(ok) settings.Set(ToolbarOptions.DefaultSettingsName, page.TBO)
        Return page
    End Function
End Class
