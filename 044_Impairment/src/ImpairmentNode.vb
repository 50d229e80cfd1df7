Imports Evdavik.Documents
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Nodes
Imports Evdavik.Services

''' <summary>The inputs of the impairment test (document member "NORLEBEX.Impairment").</summary>
<ExtensionAttribute("Impairment", "Impairment-Test")>
Public Class ImpairmentExtension
    Inherits Extension
    Public Const Member As String = "NORLEBEX.Impairment"
    Public Sub New()
        AddSpecification(New MemberSpecification(Member, GetType(Impairment), "Impairment") With {.AutoCreate = True})
        m_DisplayName = "NORLEBEX Impairment"
    End Sub
End Class

''' <summary>Page of the impairment test (FormImpairment) for the last actual statement, whose equity is the balance-sheet equity.</summary>
<NodeAttribute("Impairment", "Impairment-Test")>
Public Class ImpairmentNode
    Inherits FormNode
    Private ReadOnly m_form As New FormImpairment()
    Public Overrides Function control() As Control
        Return m_form
    End Function
    Public Overrides Sub ToForm()
        Dim ja = _AggrServicesExtension.IstJahresabschluesse(m_document).letzter()
        m_form.currency = CType(_AggrServicesExtension.Currency(m_document), teldarel.common.currency)
        m_form.Jahr = ja.jahrgang
        m_form.Data = CType(m_document(ImpairmentExtension.Member), Impairment)
        m_form.BilEigenkapital = ja("eigenkapital")
        ' The company value of the valuation (mix 0); after tax is after the owners' personal tax when that is switched on.
        Dim uw As New norlebex.UWert.UWDocument(m_document)
        Dim wert As Double = norlebex.UWert.UWRisikozuschlag.Create(uw, uw.SimResultAlternative(0)).Unternehmenswert()
        m_form.UWertVSTR = wert
        m_form.UWertNSTr = If(uw.UWParameter.PersoenlicheSteuer.Enabled, wert * uw.UWParameter.PersoenlicheSteuer.UnternehmensAnteil, wert)
        ' The valuation's parameters (its costs grow with the sales, 084 AdvanceYear); the WACC of the first year.
        Dim p = uw.UWParameter, w = uw.Wachstum, pct = teldarel.common.currency.percentonedigit
        m_form.Wachstumsrate1.Text = pct.Format(w.WachstumsrateUmsatz1)
        m_form.Wachstumsrate2.Text = pct.Format(w.WachstumsrateUmsatz2)
        m_form.LaengePhase1.Text = w.LaengePhase1.ToString()
        m_form.Nachfragewachstum.Text = pct.Format(p.Nachfragewachstumsrate)
        m_form.WachstumFix.Text = Evdavik.Central.Instance.Translator()("VC.ja")
        m_form.Fremdkapitalkosten.Text = pct.Format(p.fremdkapitalzins)
        m_form.Eigenkapitalkosten.Text = pct.Format(p.EKKZ(m_document, New norlebex.UWert.EKKParamPerYear(uw.Planungen(0)("eigenkapitalquote"))))
        m_form.WACC.Text = pct.Format(New norlebex.UWert.Unternehmenswertmodell(uw, 0, New Evdavik.Aggr.Lengths(uw, -1)).WACC(0))
        m_form.Steuersatz.Text = pct.Format(p.Steuersatz)
        m_form.cur1.Text = m_form.currency.unit : m_form.cur2.Text = m_form.currency.unit : m_form.cur3.Text = m_form.currency.unit
    End Sub
    Public Overrides Sub FromForm()
        m_document(ImpairmentExtension.Member) = m_form.Data
    End Sub
End Class
