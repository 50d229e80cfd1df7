' A WinForms panel that edits the WACC settings of a company valuation and shows two derived
' figures: the WACC in percent and the equity requirement. SetData must run before any handler
' fires, because every handler writes straight into m_u. SetData also subscribes to
' PropertyChanged on both parameter objects, so any parameter change, including one made through
' this panel, recomputes both figures. Each recomputation builds a fresh UWDocument from m_doc. A
' culture change retranslates the labels and rebinds the PD adjustment list.
Imports Evdavik.BaseCtrl
Imports Evdavik.Aggr
Imports Evdavik.Central.Charting
Imports Evdavik.Algebra
Imports Evdavik.Basics
Imports Evdavik.Formatting

Public Class BoxWACC : Inherits UserControl : Implements Evdavik.ICultureChanged

    Protected m_u As UnternehmenswertParameter
    Protected m_w As Evdavik.Aggr.WachstumsParameter
    Protected j As teldarel.data.Jahresabschluss
    Protected m_cur As Evdavik.Formatting.INumberConvertible(Of Double)
    Protected m_doc As Evdavik.Documents.IDocument

    ''' <summary>
    ''' WACCNames and WACCTypes are parallel arrays: combo index i shows WACCNames(i) and stands for
    ''' WACCTypes(i), so both must keep the same order and length. The names are translated once,
    ''' when the class is first used, and OnCultureChanged does not refresh them.
    ''' </summary>
    Public Shared WACCNames() As String = {Evdavik.Central.Instance.Translator()("VC.ZuMarktwerten"),
                                 Evdavik.Central.Instance.Translator()("VC.ZuBilanzwerten"),
                                 Evdavik.Central.Instance.Translator()("VC.risikoadjustiert"),
                                 Evdavik.Central.Instance.Translator()("VC.NachZielkapitalstruktur")}

    Public Shared WACCTypes() As WACCTyp = {norlebex.UWert.WACCTyp.zumarktwerten,
                                 norlebex.UWert.WACCTyp.zubuchwerten,
                                 norlebex.UWert.WACCTyp.risikoadjust,
                                 norlebex.UWert.WACCTyp.zielkapstruk}

    ''' <summary>
    ''' The array is shared by every instance, so the label changes made in OnCultureChanged show up
    ''' in every BoxWACC.
    ''' </summary>
    Protected Shared pditems() As PDValues = {New PDValues With {.value = PDAnpassen.ohne, .label = ("ohne")},
                                            New PDValues With {.value = PDAnpassen.fr, .label = ("Finanzrating")},
                                            New PDValues With {.value = PDAnpassen.frmw, .label = ("Finanzrating aus MW")},
                                            New PDValues With {.value = PDAnpassen.ausfall, .label = ("Ausfallgrund")}}

    Protected Class PDValues
        Property value As PDAnpassen
        Property label As String
    End Class

    Public Sub New()
        InitializeComponent() : Evdavik.Basics.ResourceCulture.Handle(Me)
        WACC.BackColor = BaseColors.ContrastBackground
        EKBedarf.BackColor = BaseColors.ContrastBackground

        WACCTyp.Items.AddRange(WACCNames)

        BoxPDAnpassen.DisplayMember = "label"
        BoxPDAnpassen.ValueMember = "value"
        BoxPDAnpassen.DataSource = pditems

        ' The demo version locks the debt cost form, the planning duration and the interest
        ' correction.
        If BaseControl.isdemoversion = True Then
            FormFKK1.Enabled = False
            Dauer.Enabled = False
            Zinskorrektur.Enabled = False
        End If

    End Sub

    Public Sub SetData(doc As Evdavik.Documents.IDocument, u As UnternehmenswertParameter, w As Evdavik.Aggr.WachstumsParameter, j As teldarel.data.Jahresabschluss, cur As Evdavik.Formatting.INumberConvertible(Of Double), allowedEKK As EKKMethods, allowedFKK As FKKMethods)

        Me.j = j
        ' The handler is detached from the previous objects first, so repeated SetData calls
        ' neither keep listening to old parameters nor subscribe twice.
        If m_u IsNot Nothing Then RemoveHandler m_u.PropertyChanged, AddressOf Me.OnUwParameterChanged
        If m_w IsNot Nothing Then RemoveHandler m_w.PropertyChanged, AddressOf Me.OnUwParameterChanged
        m_u = u : m_w = w : m_doc = doc
        If m_u IsNot Nothing Then AddHandler m_u.PropertyChanged, AddressOf Me.OnUwParameterChanged
        If m_w IsNot Nothing Then AddHandler m_w.PropertyChanged, AddressOf Me.OnUwParameterChanged

        m_cur = cur
        FormEKK1.Allowed = allowedEKK
        FormFKK1.Allowed = allowedFKK

        UpdateWACC(j)

        'EKBedarf
        cur1.Text = m_cur.unit : CURBoersenwert.Text = m_cur.unit

        BoxBoersenwert.NumberFormat = m_cur

        UpdateEKBedarf()


        ' From here on m_u is read directly, so a Nothing parameter object fails at this point.
        Dauer.SetIntValue(m_u.Dauer)
        FormFKK1.setdata(m_u)
        FormEKK1.setdata(m_u, doc)
        Zinskorrektur.SetPercentValue(m_u.ZinskorrekturWACC)
        UsePensionskosten.Checked = m_u.usepensionskosten

        ' Changing the index raises WACCTyp_SelectedIndexChanged, which writes the type back, sets
        ' the market value box visibility and recomputes the WACC.
        SelectedWACCTyp = m_u.WACCTyp
        BoxPDAnpassen.SelectedValue = m_u.PDAnpassen

        BoxBoersenwert.SetDoubleValue(m_u.Boersenwert)
    End Sub

    ''' <summary>
    ''' Uses the first simulation alternative to get the multi-year risk amount for index 0,
    ''' formatted in the document currency. Any exception while building or evaluating this shows
    ''' "unsimuliert" instead.
    ''' </summary>
    Private Sub UpdateEKBedarf()
        Try
            Dim uwdoc As New UWDocument(m_doc)
            Me.EKBedarf.Text = m_cur.Format((New Risikomengen(uwdoc,
                           uwdoc.SimResultAlternative(0), False)).MehrjahresRisikomenge(0))
        Catch ex As Exception
            Me.EKBedarf.Text = "unsimuliert"
        End Try
    End Sub

    Private Sub WACCTyp_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles WACCTyp.SelectedIndexChanged
        ' Rejects -1, which means no selection, and any index beyond the mapped types.
        If WACCTyp.SelectedIndex >= 0 And WACCTyp.SelectedIndex < WACCTypes.Length Then
            m_u.WACCTyp = WACCTypes(WACCTyp.SelectedIndex)
            ' The market value input only matters for the market-value WACC. Its VisibleChanged
            ' handler also hides or shows the label and the unit.
            Me.BoxBoersenwert.Visible = (m_u.WACCTyp = norlebex.UWert.WACCTyp.zumarktwerten)
            UpdateWACC(Me.j)
        End If

    End Sub

    Private Property SelectedWACCTyp() As WACCTyp
        Get
            Return m_u.WACCTyp
        End Get
        Set(ByVal value As WACCTyp)
            ' IndexOf gives -1 for a type missing from WACCTypes, and the current selection is
            ' then left unchanged.
            Dim pos = Array.IndexOf(WACCTypes, value)
            If pos >= 0 And pos < WACCTyp.Items.Count Then
                WACCTyp.SelectedIndex = pos
            End If
        End Set
    End Property

    Public Sub UpdateWACC(ByVal j As teldarel.data.Jahresabschluss)
        Me.j = j
        Try

            Dim uwdoc As New UWDocument(m_doc)
            Dim W As New UWDocument.WACCInfoStruct(j)
            Dim waccValue As Double = uwdoc.WACCInfo(W, New Risikomengen(uwdoc,
                           uwdoc.SimResultAlternative(0), False))
            ' The result is a fraction shown as a percentage with one decimal, so 0.0834 is
            ' displayed as "8.3".
            WACC.Text = (100 * waccValue).ToString("0.0")
        Catch ex As Exception
            WACC.Text = "unsimuliert"
        End Try
    End Sub
    Private Sub Dauer_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dauer.Validated
        Dauer.GetIntValue(m_u.Dauer)
    End Sub
    Private Sub UsePensionskosten_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsePensionskosten.CheckedChanged
        m_u.usepensionskosten = UsePensionskosten.Checked
    End Sub

    ''' <summary>
    ''' Because both parameter objects report here, an edit made in this panel also causes a full
    ''' recomputation.
    ''' </summary>
    Private Sub OnUwParameterChanged(sender As Object, args As System.ComponentModel.PropertyChangedEventArgs)
        UpdateWACC(Me.j)
        UpdateEKBedarf()
    End Sub

    Private Sub Zinskorrektur_ValueValidated(newvalue As Double) Handles Zinskorrektur.ValueValidated
        ' The box holds percent and the parameter holds a fraction, so an entry of 1.5 is stored
        ' as 0.015.
        m_u.ZinskorrekturWACC = newvalue / 100.0

    End Sub

    Private Sub Fremdkapitalzins_ValueValidated(newvalue As Double) Handles Fremdkapitalzins.ValueValidated
        m_u.fremdkapitalzins = newvalue / 100.0
    End Sub

    Private Sub FKK_ValueValidated(newvalue As Double)
        m_u.fremdkapitalzins = newvalue / 100.0
    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        Dim tr = Evdavik.Central.Instance.Translator()
        Me.GroupBox1.Text = tr("VC.WACCBerechnungFürDcf")
        Me.Label9.Text = tr("VC.Jahre")

        Me.UsePensionskosten.Text = tr("VC.PensionsrückstellungskostensatzBerücksichtigen")
        Me.Label16.Text = tr("VC.PlanungsdauerFürEigenkapitalbedarf")
        Me.Label39.Text = tr("VC.ZinskorrekturBeiNegativenZahlungen")
        Me.Label17.Text = tr("VC.Eigenkapitalbedarf")
        Me.LabelBörsenwert.Text = tr("VC.Boersenwert")
        Me.LabelPDAnpassen.Text = tr("VC.PDAnpassung")


        ' Detaching the DataSource and binding it again makes the combo box reread the changed
        ' labels. The member names are set again before the rebinding.
        pditems(0).label = tr("VC.Ohne")
        pditems(1).label = tr("Finanzrating")
        pditems(2).label = tr("FinanzratingMW")
        pditems(3).label = tr("VC.Ausfallgrund")
        Me.BoxPDAnpassen.DataSource = Nothing
        Me.BoxPDAnpassen.DisplayMember = "label"
        Me.BoxPDAnpassen.ValueMember = "value"
        Me.BoxPDAnpassen.DataSource = pditems

    End Sub

    Private Sub BoxPDAnpassen_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles BoxPDAnpassen.SelectionChangeCommitted
        ' SelectionChangeCommitted fires only on user choice, so the programmatic selection in
        ' SetData and the rebinding in OnCultureChanged do not write back here.
        m_u.PDAnpassen = (BoxPDAnpassen.SelectedValue)
    End Sub

    Private Sub BoxBoersenwert_ValueValidated(newvalue As Double) Handles BoxBoersenwert.ValueValidated
        m_u.Boersenwert = newvalue
    End Sub

    Private Sub BoxBoersenwert_VisibleChanged(sender As Object, e As EventArgs) Handles BoxBoersenwert.VisibleChanged
        LabelBörsenwert.Visible = BoxBoersenwert.Visible
        CURBoersenwert.Visible = BoxBoersenwert.Visible
    End Sub
End Class
