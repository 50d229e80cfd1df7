' Option pages that NavBase.Program.OnAddOptions and FileOpenPageDefinition create:
' each shows its settings object in a
' property grid and stores it under its settings key when OK or Apply is clicked.
Imports Evdavik.Render

Public Class FileOpenPage
    Inherits UserControl
    Private ReadOnly m_grid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}
    Private m_fho As FileHandlingOptions
    Public RFL As RecentFileList

    Public Sub New(ByVal form As IFormOptions, ByVal editable As Boolean)
        Text = Central.Instance.Get(Sole.Translator)("FP.Caption")
        m_grid.Enabled = editable
        Controls.Add(m_grid)
        ' The options stored under FileHandlingOptions.DefaultSettingsName are loaded; when none
        ' are stored, a new FileHandlingOptions is shown instead.
        FHO = Central.Instance.Get(Sole.Settings).Get(Of FileHandlingOptions)(FileHandlingOptions.DefaultSettingsName)
        If FHO Is Nothing Then FHO = New FileHandlingOptions
        ' On OK or Apply the object in FHO is written back under the same key, so edits made in
        ' the grid to that object are kept.
        AddHandler form.ApplyClicked, Sub(ok) Central.Instance.Get(Sole.Settings).Set(FileHandlingOptions.DefaultSettingsName, FHO)
    End Sub

    Public Property FHO() As FileHandlingOptions
        Get
            Return m_fho
        End Get
        Set(ByVal value As FileHandlingOptions)
            m_fho = value
            ' Setting FHO also puts the object into the grid, so the grid edits the same instance
            ' that Apply stores.
            m_grid.SelectedObject = value
        End Set
    End Property
End Class

Public Class PrintHeaderPage
    Inherits UserControl
    Private ReadOnly m_grid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}
    Private m_po As HeaderFooter

    Public Sub New(ByVal form As FormOptions)
        Text = Central.Instance.Get(Sole.Translator)("PH.Caption")
        Controls.Add(m_grid)
        ' Nothing is stored under "printing" while po has never been set.
        AddHandler form.ApplyClicked, Sub(ok) If m_po IsNot Nothing Then Central.Instance.Get(Sole.Settings).Set("printing", m_po)
    End Sub

    Public Property po() As HeaderFooter
        Get
            Return m_po
        End Get
        Set(ByVal value As HeaderFooter)
            ' A null value is replaced by a new HeaderFooter, so once po is set, Apply always has
            ' an object to store.
            m_po = If(value, New HeaderFooter)
            m_grid.SelectedObject = m_po
        End Set
    End Property
End Class
