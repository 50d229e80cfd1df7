' Tabbed options dialog that hosts pages wrapped in TabbedControl and reports Apply, OK and Help
' clicks to its owner through events. Each tab page is set up lazily with OnTabFirstSelected the
' first time it is shown, and only once per dialog. The last chosen tab index is kept in a Shared
' field, so the next dialog opens on that tab.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Evdavik
Imports Evdavik.BaseData

Partial Public Class FormOptions
    Inherits System.Windows.Forms.Form
    Implements IFormOptions
    Implements ICultureChanged

    Private m_doc As IDocument
    Event ApplyClicked As ApplyClickedHandler Implements IFormOptions.ApplyClicked

    Public Sub New(doc As IDocument)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        m_doc = doc
        AddHandler TabControl1.SelectedIndexChanged, AddressOf OnSelectedIndexChanged
        ' This restores the tab chosen when an earlier dialog closed; the handler added just above
        ' can run first-selection setup for it.
        TabControl1.SelectedIndex = recentpage
        Basics.ResourceCulture.Handle(CType(Me, ICultureChanged))
    End Sub

    Private Sub Apply_Click(sender As Object, e As EventArgs) Handles Apply.Click
        ' False asks handlers to apply the settings while the dialog stays open; OK passes True.
        RaiseEvent ApplyClicked(False)
    End Sub
    Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
        RaiseEvent ApplyClicked(True)
        ' recentpage is saved only on OK and Cancel, so closing the dialog any other way keeps the
        ' earlier value.
        recentpage = TabControl1.SelectedIndex
        DialogResult = DialogResult.OK
    End Sub
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        recentpage = TabControl1.SelectedIndex
        DialogResult = DialogResult.Cancel
    End Sub
    Event HelpClicked As HelpClickedHandler Implements IFormOptions.HelpClicked
    Private Sub Help_Click(sender As Object, e As EventArgs) Handles Help.Click
        RaiseEvent HelpClicked(TabControl1.SelectedTab)
    End Sub
    ''' <summary>
    ''' Pages whose OnTabFirstSelected has already run in this dialog.
    ''' </summary>
    Private ReadOnly selected As New HashSet(Of TabPage)

    Private Sub OnSelectedIndexChanged(sender As Object, e As EventArgs)
        TabActivation()
    End Sub

    Private Sub TabActivation()
        If TabControl1.SelectedTab IsNot Nothing Then
            If Not selected.Contains(TabControl1.SelectedTab) Then
                selected.Add(TabControl1.SelectedTab)
                ' The wait cursor covers page setup and is reset in Finally, even if the setup
                ' throws.
                Cursor = Cursors.WaitCursor
                Try
                    ' The cast needs the selected page to be a TabbedControl, which both AddPage
                    ' overloads ensure for the pages they add.
                    CType(TabControl1.SelectedTab, TabbedControl).OnTabFirstSelected(Me, m_doc)
                Finally
                    Cursor = Cursors.Default
                End Try
            End If
        End If
    End Sub

    Private ReadOnly Property DesignModeNew As Boolean Implements IFormOptions.DesignMode
        Get
            Return DesignMode
        End Get
    End Property

    Public ReadOnly Property ApplyButton As Button
        Get
            Return Apply
        End Get
    End Property

    Public ReadOnly Property OKbutton As Button
        Get
            Return OK
        End Get
    End Property

    Public ReadOnly Property m_helpbutton As Button
        Get
            Return Help
        End Get
    End Property

    Public Sub AddPage(page As UserControl)
        TabControl1.TabPages.Add(New TabbedControl(page))
    End Sub

    Public Sub AddPage(creator As IOptionsCreator)
        TabControl1.TabPages.Add(New TabbedControl(creator))
    End Sub

    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        With Central.Instance.Get(Of ILocalizeString)(Sole.Translator)
            Help.Text = .Item("Help")
            OK.Text = .Item("OK")
            Apply.Text = .Item("Apply")
            Cancel.Text = .Item("Cancel")
            Text = .Item("FormOptionsCaption")
        End With
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Load runs activation for the tab that is selected at startup, because no index change
        ' may have fired for it.
        TabActivation()
    End Sub

    Private Shared recentpage As Integer = 0
End Class
