''' <summary>
''' Hosts a rendered report page that lists the assets of an Anlageinventar and, when a
''' LeasingInventar is passed, its plain leasing contracts, inside a RenderedForm that fills the
''' control. The constructor builds the Paragraph from CreateRI, and SetData relies on that table
''' order: index 0 is RenderKredite fed from the asset inventory, and index 1 is RenderNL fed from
''' the leasing inventory. The two buttons add entries to those inventories. The inventory's
''' AnlageAdded and AnlageDeleted events re-render the page, and their handlers are detached on
''' Disposed. Images of the page or its selection come straight from the RenderedForm.
''' </summary>
Public Class FormKredite
    Inherits Evdavik.BaseCtrl.BaseControl
    Implements Evdavik.Render.IRendering

    Protected m_form As Evdavik.Render.RenderedForm
    Protected m_rc As Evdavik.Render.Paragraph

    Protected m_ki As norlebex.Anlagespiegel.Anlageinventar
    Protected m_pl As teldarel.data.Jahresabschluesse
    ''' <summary>The plain leasing contracts the page lists and adds to, or Nothing where leasing is not shown.</summary>
    Protected m_li As norlebex.Anlagespiegel.LeasingInventar

    Public Event LeasingAdded(ByVal l As norlebex.Anlagespiegel.NormalLeasing)

    Public Sub New(ByVal ki As norlebex.Anlagespiegel.Anlageinventar, ByVal pl As teldarel.data.Jahresabschluesse, Optional ByVal li As norlebex.Anlagespiegel.LeasingInventar = Nothing)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The leasing flag follows whether li was given, so r(1) exists exactly when SetData casts
        ' it to RenderNL.
        Me.m_rc = New Evdavik.Render.Paragraph(CreateRI(li IsNot Nothing), Me)
        Me.m_ki = ki
        Me.m_pl = pl
        Me.m_li = li
        Me.ButtonNewLeasing.Visible = li IsNot Nothing

        Dim rf As New Evdavik.Render.RenderedForm(New Evdavik.Render.Report(Me.m_rc))
        rf.Location = New Point(16, 40)
        ' Location and size leave 16 pixels at each side, 40 above for the buttons and 10 below,
        ' and the four anchors keep those margins when the control is resized.
        rf.Size = New System.Drawing.Size(Me.Width - 32, Me.Height - 50)
        rf.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right

        Me.m_form = rf
        Me.m_form.render()

        ' These handlers call m_form.render, so they are attached only after m_form has been set.
        AddHandler Me.m_ki.AnlageAdded, AddressOf OnKreditAdded
        AddHandler Me.m_ki.AnlageDeleted, AddressOf OnKreditDeleted

        Me.Controls.Add(rf)

    End Sub

#Region " Anlagen/Kredite "

    Public Sub SetData(ByVal r As Evdavik.Render.Paragraph) Implements Evdavik.Render.IRendering.SetData
        FormKredite.SetDataRI(r, Me.m_ki)
        If Me.m_li IsNot Nothing Then CType(r(1), norlebex.Anlagespiegel.RenderNL).SetData(Me.m_li)
    End Sub

    Public Sub Render()
        Me.m_form.render()
    End Sub

    ''' <summary>The assets' table, and with leasing the plain leasing contracts' table (RenderNL) after it.</summary>
    Public Shared Function CreateRI(Optional ByVal leasing As Boolean = False) As Evdavik.Render.RenderInfo()
        If leasing Then Return New Evdavik.Render.RenderInfo() {New RenderKredite, New RenderNL}
        Return New Evdavik.Render.RenderInfo() {New RenderKredite}
    End Function

    Public Shared Sub SetDataRI(ByVal r As Evdavik.Render.Paragraph, ByVal ki As norlebex.Anlagespiegel.Anlageinventar)
        CType(r(0), norlebex.Anlagespiegel.RenderKredite).SetData(ki)
    End Sub

#End Region



    Private Sub ButtonNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNew.Click
        Dim newAnlage As New norlebex.Anlagespiegel.Anlage
        ' The new asset starts at the start date of the first Jahresabschluss, which requires m_pl
        ' to hold at least one entry.
        newAnlage.anfang = Me.m_pl(0).startdate
        Dim run As Integer = 0
        Dim i As Integer
        Dim bez As String = "Anlage"
        Dim repeat As Boolean
        Do
            repeat = False
            If run > 0 Then
                ' The first try is the literal "Anlage"; on a case-insensitive clash, later tries
                ' use the translated "VC.Anlage" text with the run number, as Text(1), Text(2) and
                ' so on.
                bez = String.Format("{0}({1})", Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)("VC.Anlage"), run)
            End If
            run += 1

            For i = 0 To Me.m_ki.Anlagen.Length - 1
                If String.Equals(Me.m_ki.Anlagen(i).bezeichnung, bez, StringComparison.OrdinalIgnoreCase) Then
                    repeat = True
                    Exit For
                End If
            Next
        Loop While repeat

        newAnlage.bezeichnung = bez
        Me.m_ki.AddAnlage(newAnlage)
        newAnlage.OnActivate()

    End Sub

    ''' <summary>A new plain leasing contract from the plan's start; the node that edits it is added through LeasingAdded.</summary>
    Private Sub ButtonNewLeasing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNewLeasing.Click
        Dim l As New norlebex.Anlagespiegel.NormalLeasing
        l.LeasingBeginn = Me.m_pl(0).startdate
        ' The first contract keeps its default name, and later ones are named from the count
        ' before adding, so with two contracts present the third becomes "Leasing(2)".
        If Me.m_li.leasing.Count > 0 Then l.bezeichnung = String.Format("Leasing({0})", Me.m_li.leasing.Count)
        Me.m_li.leasing.Add(l)
        ' Rendering before LeasingAdded puts the new row on the page before subscribers add its
        ' editor node, and OnActivate comes last.
        Me.m_form.render()
        RaiseEvent LeasingAdded(l)
        l.OnActivate()
    End Sub

#Region " PaintToImage "

    Public Function PaintToImage() As Image
        Return Me.m_form.PaintToImage
    End Function

    Public Function PaintSelectionToImage() As Image
        Return Me.m_form.PaintSelectionToImage
    End Function

    Public ReadOnly Property Selection() As Evdavik.Render.RenderInfo()
        Get
            Return Me.m_form.Selection
        End Get
    End Property

    Protected Sub OnKreditAdded(ByVal k As norlebex.Anlagespiegel.Anlage)
        Me.m_form.render()
    End Sub

    Protected Sub OnKreditDeleted(ByVal k As norlebex.Anlagespiegel.Anlage)
        Me.m_form.render()
    End Sub

    Private Sub OnFormKrediteDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Detaching stops the inventory, which can outlive this control, from keeping it reachable
        ' and from calling render on a disposed form.
        RemoveHandler Me.m_ki.AnlageAdded, AddressOf OnKreditAdded
        RemoveHandler Me.m_ki.AnlageDeleted, AddressOf OnKreditDeleted
    End Sub

#End Region

End Class
