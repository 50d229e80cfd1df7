' Parameter boxes the UWert forms place (FormUwParameterDCF, FormUWMultiplikator, FormEKK).
' Built in code like the designer-made boxes: each SetData shows the values, each edit writes them back.
Imports Evdavik.BaseCtrl
Imports norlebex.UWert

''' <summary>Base: a two-column table (caption, editor) that grows with its rows; a refused entry is marked on its box, as in the designer-made boxes.</summary>
Public MustInherit Class BoxRows
    Inherits UserControl
    ''' <summary>
    ''' The table starts with one row for the title; Row appends below it and the panel resizes with
    ''' its content.
    ''' </summary>
    Protected ReadOnly Table As New TableLayoutPanel With {.ColumnCount = 2, .RowCount = 1, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Dock = DockStyle.Fill}
    ''' <summary>
    ''' One ErrorProvider shared by every DoubleBox row of the box, so a refused entry is flagged
    ''' next to its own editor.
    ''' </summary>
    Private ReadOnly Errors As New ErrorProvider
    ''' <summary>
    ''' In VB, a derived class's field initializers run after this constructor returns. So the title
    ''' takes row 0 before the fields' Row calls add their rows in declaration order.
    ''' </summary>
    Protected Sub New(title As String)
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Controls.Add(Table)
        Dim l As New Label With {.Text = title, .AutoSize = True, .ForeColor = Color.Maroon, .Font = New Font("Verdana", 8.25!, FontStyle.Bold)}
        ' The title spans both columns of row 0.
        Table.Controls.Add(l, 0, 0)
        Table.SetColumnSpan(l, 2)
    End Sub
    Protected Function Row(Of T As Control)(caption As String, editor As T) As T
        ' The new row index is the current RowCount, so the first editor row is 1, after the
        ' title.
        Dim r = Table.RowCount
        Table.RowCount = r + 1
        Table.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, r)
        Table.Controls.Add(editor, 1, r)
        ' A generic T cannot be cast to DoubleBox directly, hence the detour through Object.
        If TypeOf editor Is DoubleBox Then CType(CObj(editor), DoubleBox).ErrorProvider = Errors
        Return editor
    End Function
End Class

''' <summary>Risk profile valuation (RisikoprofilMethode): position, method, manual factor / quantile level, risk-adjusted flag.</summary>
Public Class BoxRisikoprofil
    Inherits BoxRows
    Protected m_data As RisikoprofilMethode
    Private WithEvents Position As ComboBox = Row("Position", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Private WithEvents Methode As ComboBox = Row("Bewertungsmethode", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200})
    Private WithEvents DiskontFaktor As DoubleBox = Row("Diskontierungsfaktor", New DoubleBox)
    Private WithEvents QuantilNiveau As PercentBox = Row("Quantilniveau %", New PercentBox)
    Private WithEvents Risikogerecht As CheckBox = Row("Risikogerecht", New CheckBox)

    Public Sub New()
        MyBase.New("Risikoprofil")
        ' Offers the names of Bemessungsgrundlage's non-empty positions; the chosen name string is
        ' what Position_Changed stores.
        Position.Items.AddRange(Bemessungsgrundlage.NonEmptyPositionen.Select(Function(b) CObj(b.member.Name)).ToArray())
        ' The method list holds the enum values themselves, so SelectedItem maps back to the
        ' property unchanged.
        Methode.Items.AddRange([Enum].GetValues(GetType(RisikoprofilMethode.BewertMethod)).Cast(Of Object).ToArray())
    End Sub

    Public Sub SetData(rp As RisikoprofilMethode)
        ' m_data is cleared while the controls are filled, so the change events this raises are
        ' ignored and do not write into the object. It is set only once all controls show its
        ' values.
        m_data = Nothing
        Position.SelectedItem = rp.Position
        Methode.SelectedItem = rp.PESimBewertMethode
        DiskontFaktor.SetDoubleValue(rp.PESimDiskontFaktManual)
        QuantilNiveau.SetPercentValue(rp.PESimQuantilNiveau)
        Risikogerecht.Checked = rp.Risikogerecht
        m_data = rp
    End Sub

    Private Sub Position_Changed(sender As Object, e As EventArgs) Handles Position.SelectedIndexChanged
        ' A cleared selection is ignored rather than written as Nothing.
        If m_data IsNot Nothing AndAlso Position.SelectedItem IsNot Nothing Then m_data.Position = Position.SelectedItem
    End Sub
    Private Sub Methode_Changed(sender As Object, e As EventArgs) Handles Methode.SelectedIndexChanged
        If m_data IsNot Nothing AndAlso Methode.SelectedItem IsNot Nothing Then m_data.PESimBewertMethode = Methode.SelectedItem
    End Sub
    Private Sub DiskontFaktor_Validated(newvalue As Double) Handles DiskontFaktor.ValueValidated
        If m_data IsNot Nothing Then m_data.PESimDiskontFaktManual = newvalue
    End Sub
    Private Sub QuantilNiveau_Validated(newvalue As Double) Handles QuantilNiveau.ValueValidated
        ' The editor works in percent and the object holds a fraction: 95 is stored as 0.95.
        If m_data IsNot Nothing Then m_data.PESimQuantilNiveau = newvalue / 100.0
    End Sub
    Private Sub Risikogerecht_Changed(sender As Object, e As EventArgs) Handles Risikogerecht.CheckedChanged
        If m_data IsNot Nothing Then m_data.Risikogerecht = Risikogerecht.Checked
    End Sub
End Class

''' <summary>Growth of the years after the plan (WachstumsParameter): phase 1's sales growth and length, phase 2's (terminal) growth,
''' and the quotas by which those years depreciate, invest and pay out (in percent; phase 2 invests at its depreciation quota).</summary>
Public Class BoxWachstum
    Inherits BoxRows
    Protected m_w As Evdavik.Aggr.WachstumsParameter
    Private WithEvents Rate1 As PercentBox = Row("Wachstumsrate Phase 1", New PercentBox With {.Name = "Wachstumsrate1"})
    ''' <summary>
    ''' MinValue 0 keeps the phase length from going negative.
    ''' </summary>
    Private WithEvents Laenge1 As IntBox = Row("Dauer Phase 1 (Jahre)", New IntBox With {.Name = "LaengePhase1", .MinValue = 0})
    Private WithEvents Abschreibung1 As PercentBox = Row("Abschreibungsquote Phase 1 (der Sachanlagen)", New PercentBox With {.Name = "Abschreibungsquote1"})
    Private WithEvents Investition1 As PercentBox = Row("Investitionsquote Phase 1 (vom Umsatz)", New PercentBox With {.Name = "Investitionsquote1"})
    Private WithEvents Zeitpunkt1 As PercentBox = Row("Investitionszeitpunkt (Anteil am Jahr)", New PercentBox With {.Name = "Investitionszeitpunkt1"})
    Private WithEvents Ausschuettung1 As PercentBox = Row("Ausschüttungsquote Phase 1", New PercentBox With {.Name = "Ausschuettungsquote1"})
    Private WithEvents Rate2 As PercentBox = Row("Wachstumsrate Phase 2", New PercentBox With {.Name = "Wachstumsrate2"})
    Private WithEvents Abschreibung2 As PercentBox = Row("Abschreibungsquote Phase 2 (der Sachanlagen)", New PercentBox With {.Name = "Abschreibungsquote2"})
    Private WithEvents Ausschuettung2 As PercentBox = Row("Ausschüttungsquote Phase 2", New PercentBox With {.Name = "Ausschuettungsquote2"})

    Public Sub New()
        MyBase.New("Wachstum nach der Planung")
    End Sub

    Public Sub SetData(w As Evdavik.Aggr.WachstumsParameter)
        ' Same guard as in BoxRisikoprofil: no write-back while the editors are being filled.
        m_w = Nothing
        Rate1.SetPercentValue(w.WachstumsrateUmsatz1)
        Laenge1.SetIntValue(w.LaengePhase1)
        Rate2.SetPercentValue(w.WachstumsrateUmsatz2)
        Abschreibung1.SetPercentValue(w.Abschreibungsquote1)
        Investition1.SetPercentValue(w.Investitionsquote1)
        Zeitpunkt1.SetPercentValue(w.Investitionszeitpunkt1)
        Ausschuettung1.SetPercentValue(w.Ausschuettungsquote1)
        Abschreibung2.SetPercentValue(w.Abschreibungsquote2)
        Ausschuettung2.SetPercentValue(w.Ausschuettungsquote2)
        m_w = w
    End Sub

    Private Sub Rate1_Validated(newvalue As Double) Handles Rate1.ValueValidated
        ' Like the other percent rows, an entry of 3 is stored as 0.03.
        If m_w IsNot Nothing Then m_w.WachstumsrateUmsatz1 = newvalue / 100.0
    End Sub
    Private Sub Laenge1_Validated(newvalue As Double) Handles Laenge1.ValueValidated
        ' The validated value arrives as Double; CInt rounds it to the nearest integer, with
        ' halves going to the even one.
        If m_w IsNot Nothing Then m_w.LaengePhase1 = CInt(newvalue)
    End Sub
    Private Sub Rate2_Validated(newvalue As Double) Handles Rate2.ValueValidated
        If m_w IsNot Nothing Then m_w.WachstumsrateUmsatz2 = newvalue / 100.0
    End Sub
    Private Sub Abschreibung1_Validated(newvalue As Double) Handles Abschreibung1.ValueValidated
        If m_w IsNot Nothing Then m_w.Abschreibungsquote1 = newvalue / 100.0
    End Sub
    Private Sub Investition1_Validated(newvalue As Double) Handles Investition1.ValueValidated
        If m_w IsNot Nothing Then m_w.Investitionsquote1 = newvalue / 100.0
    End Sub
    Private Sub Zeitpunkt1_Validated(newvalue As Double) Handles Zeitpunkt1.ValueValidated
        If m_w IsNot Nothing Then m_w.Investitionszeitpunkt1 = newvalue / 100.0
    End Sub
    Private Sub Ausschuettung1_Validated(newvalue As Double) Handles Ausschuettung1.ValueValidated
        If m_w IsNot Nothing Then m_w.Ausschuettungsquote1 = newvalue / 100.0
    End Sub
    Private Sub Abschreibung2_Validated(newvalue As Double) Handles Abschreibung2.ValueValidated
        If m_w IsNot Nothing Then m_w.Abschreibungsquote2 = newvalue / 100.0
    End Sub
    Private Sub Ausschuettung2_Validated(newvalue As Double) Handles Ausschuettung2.ValueValidated
        If m_w IsNot Nothing Then m_w.Ausschuettungsquote2 = newvalue / 100.0
    End Sub
End Class

''' <summary>Net bank debt and pension provisions of the last actual year; a typed value overrides it (nbvoverride, pensionsrueckstellungenoverride), an empty box goes back to the actual year.</summary>
Public Class BoxNBV
    Inherits BoxRows
    Protected m_uw As UnternehmenswertParameter
    Private WithEvents NBV As DoubleBox = Row("Nettobankverbindlichkeiten", New DoubleBox With {.AllowNull = True})
    Private WithEvents Pension As DoubleBox = Row("Pensionsrückstellungen", New DoubleBox With {.AllowNull = True})

    Public Sub New()
        MyBase.New("Nettobankverbindlichkeiten (Bewertungsstichtag)")
    End Sub

    ''' <summary>
    ''' The number format is set before the values so both boxes display in the document's currency.
    ''' </summary>
    Public Sub SetDocument(uw As UnternehmenswertParameter, cur As Evdavik.Formatting.INumberConvertible(Of Double), ist As teldarel.data.Jahresabschluss)
        m_uw = Nothing
        NBV.NumberFormat = cur
        Pension.NumberFormat = cur
        ' Shows the typed override if one is set, otherwise the last actual year's net bank debt.
        NBV.SetDoubleValue(If(uw.nbvoverride, ist("nettobankverbindlichkeiten")))
        Pension.SetDoubleValue(If(uw.pensionsrueckstellungenoverride, ist("pensionsrueckstellungen")))
        m_uw = uw
    End Sub

    ''' <summary>
    ''' NaN becomes Nothing, which clears the override, so the next SetDocument shows the actual
    ''' year's figure again.
    ''' </summary>
    Private Shared Function Override(v As Double) As Double?
        If Double.IsNaN(v) Then Return Nothing
        Return v
    End Function
    Private Sub NBV_Validated(newvalue As Double) Handles NBV.ValueValidated
        If m_uw IsNot Nothing Then m_uw.nbvoverride = Override(newvalue)
    End Sub
    Private Sub Pension_Validated(newvalue As Double) Handles Pension.ValueValidated
        If m_uw IsNot Nothing Then m_uw.pensionsrueckstellungenoverride = Override(newvalue)
    End Sub
End Class

''' <summary>Exit price estimate (Endwert): exit year among plan and growth years, multiple range, time weighting, risk-adjusted flag.</summary>
Public Class BoxPreisschaetzung
    Inherits BoxRows
    Protected m_data As EndwertMethode
    Private WithEvents Jahr As ComboBox = Row("Verkaufsjahr", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
    Private WithEvents FaktorMin As DoubleBox = Row("Multiplikator min", New DoubleBox)
    Private WithEvents FaktorPlan As DoubleBox = Row("Multiplikator Plan", New DoubleBox)
    Private WithEvents FaktorMax As DoubleBox = Row("Multiplikator max", New DoubleBox)
    Private WithEvents Zeitparameter As DoubleBox = Row("Zeitparameter", New DoubleBox)
    Private WithEvents Risikogerecht As CheckBox = Row("Risikogerecht", New CheckBox)

    Public Sub New()
        MyBase.New("Preisschätzung Endwert")
    End Sub

    ''' <summary>The exit year is an index into the plan years followed by the growth years (phase 1).</summary>
    Public Sub SetData(e As EndwertMethode, wp As Evdavik.Aggr.WachstumsParameter, plan As teldarel.data.Jahresabschluesse)
        ' Write-back is off while the year list is rebuilt; clearing the list also fires
        ' SelectedIndexChanged with index -1.
        m_data = Nothing
        Jahr.Items.Clear()
        ' Example: 3 plan years starting in year Y and a phase 1 of 2 years give five entries,
        ' Y..Y+4. e.Year = 3 then selects Y+3.
        Dim first = plan(0).enddate.Year
        For i = 0 To plan.Length + wp.LaengePhase1 - 1
            Jahr.Items.Add(first + i)
        Next
        ' An index past the list leaves no year selected and e.Year unchanged.
        If e.Year < Jahr.Items.Count Then Jahr.SelectedIndex = e.Year
        FaktorMin.SetDoubleValue(e.FaktorMin)
        FaktorPlan.SetDoubleValue(e.FaktorPlan)
        FaktorMax.SetDoubleValue(e.FaktorMax)
        Zeitparameter.SetDoubleValue(e.Zeitparameter)
        Risikogerecht.Checked = e.Risikogerecht
        m_data = e
    End Sub

    Private Sub Jahr_Changed(sender As Object, ev As EventArgs) Handles Jahr.SelectedIndexChanged
        ' The index is stored, not the year number, matching how SetData selects it.
        If m_data IsNot Nothing AndAlso Jahr.SelectedIndex >= 0 Then m_data.Year = Jahr.SelectedIndex
    End Sub
    Private Sub FaktorMin_Validated(v As Double) Handles FaktorMin.ValueValidated
        If m_data IsNot Nothing Then m_data.FaktorMin = v
    End Sub
    Private Sub FaktorPlan_Validated(v As Double) Handles FaktorPlan.ValueValidated
        If m_data IsNot Nothing Then m_data.FaktorPlan = v
    End Sub
    Private Sub FaktorMax_Validated(v As Double) Handles FaktorMax.ValueValidated
        If m_data IsNot Nothing Then m_data.FaktorMax = v
    End Sub
    Private Sub Zeitparameter_Validated(v As Double) Handles Zeitparameter.ValueValidated
        If m_data IsNot Nothing Then m_data.Zeitparameter = v
    End Sub
    Private Sub Risikogerecht_Changed(sender As Object, ev As EventArgs) Handles Risikogerecht.CheckedChanged
        If m_data IsNot Nothing Then m_data.Risikogerecht = Risikogerecht.Checked
    End Sub
End Class

''' <summary>Beta-dependent cost of equity (CAPM): edits the equity beta (uw.beta).</summary>
Public Class BoxBeta
    Inherits BoxRows
    Implements IEKKBox
    Protected m_data As EKMRData
    Public Event EKKChanged() Implements IEKKBox.EKKChanged
    Private WithEvents EquityBeta As DoubleBox = Row("Equity Beta", New DoubleBox)

    Public Sub New()
        MyBase.New("Beta-abhängige Eigenkapitalkosten (CAPM)")
    End Sub

    ''' <summary>
    ''' Unlike the other boxes, m_data is set before the editor is filled.
    ''' </summary>
    Public Sub SetData(uw As UnternehmenswertParameter) Implements IEKKBox.SetData
        m_data = uw.beta
        EquityBeta.SetDoubleValue(m_data.EquityBeta)
    End Sub

    Private Sub EquityBeta_Validated(newvalue As Double) Handles EquityBeta.ValueValidated
        ' Writes the beta straight into uw.beta, then raises EKKChanged so listeners can recompute
        ' the cost of equity.
        m_data.EquityBeta = newvalue
        RaiseEvent EKKChanged()
    End Sub
End Class

''' <summary>Rating-dependent cost of equity: shows the default probability (1 - confidence level of the simulation box) and the implied risk beta; it has no input of its own.</summary>
Public Class BoxRating
    Inherits BoxRows
    Implements IEKKBox
    Public Event EKKChanged() Implements IEKKBox.EKKChanged
    Private WithEvents PD As Label = Row("Ausfallwahrscheinlichkeit", New Label With {.AutoSize = True})
    Private WithEvents RisikoBeta As Label = Row("Risiko-Beta", New Label With {.AutoSize = True})

    Public Sub New()
        MyBase.New("Rating-abhängige Eigenkapitalkosten")
    End Sub

    ''' <summary>
    ''' Both labels are recomputed from uw on each call. The PD is shown as a percentage with two
    ''' decimals and the beta with two decimals.
    ''' </summary>
    Public Sub SetData(uw As UnternehmenswertParameter) Implements IEKKBox.SetData
        Dim ekmr As New EKMRBeta(uw)
        PD.Text = ekmr.PD.ToString("P2")
        RisikoBeta.Text = ekmr.RisikoBeta().ToString("0.00")
    End Sub
End Class

''' <summary>ApplyOn(key): the translated text of a key (WachstumControl captions).</summary>
Public Module LocalizeExtension
    <System.Runtime.CompilerServices.Extension>
    Public Function ApplyOn(loc As Evdavik.ILocalizeString, key As String) As String
        ' Returns the text the localizer's indexer gives for the key.
        Return loc(key)
    End Function
End Module

''' <summary>The valuation members of a document as FormUwParameterDCF reads them (doc.UWParameter, doc.WachstumsParameter).</summary>
Public Module UWDocExtension
    <System.Runtime.CompilerServices.Extension>
    Public Function UWParameter(doc As Evdavik.Documents.IReadonlyDoc) As UnternehmenswertParameter
        ' Reads the document member stored under VC.UWPARAMETER as UnternehmenswertParameter.
        Return doc.Get(Of UnternehmenswertParameter)(VC.UWPARAMETER)
    End Function
    <System.Runtime.CompilerServices.Extension>
    Public Function WachstumsParameter(doc As Evdavik.Documents.IReadonlyDoc) As Evdavik.Aggr.WachstumsParameter
        ' Reads the member under VC.WACHSTUM, the growth parameters that BoxWachstum edits.
        Return doc.Get(Of Evdavik.Aggr.WachstumsParameter)(VC.WACHSTUM)
    End Function
End Module
