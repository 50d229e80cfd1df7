' Edits the parameters of a SaniDocument: interest-rate percentages for the 1, 3, 5 and 10 year
' terms plus a surcharge, a handover date, and a choice between two boolean options held in
' EternityFinanzrating. SetCurrency must run first, because it fills the currency labels and rate
' boxes and stores the document that the date handler writes to. GetData later passes the same
' five rate fields to the boxes' GetPercentValue. Label texts come from a translator, looked up by
' key in OnCultureChanged.
Imports System.ComponentModel
Imports norlebex.sim
Imports Evdavik
Imports Evdavik.BaseCtrl

Partial Public Class FormSaniParameter
    Implements ICultureChanged

    ''' <summary>
    ''' RadioButton1 stands for False and RadioButton2 for True, as added in the constructor.
    ''' </summary>
    Public EternityFinanzrating As BaseCtrl.RadioCollection(Of Boolean)

    ''' <summary>
    ''' Stays Nothing until SetCurrency assigns it, so date changes made before then are not stored.
    ''' </summary>
    Protected m_data As SaniDocument

    Public Sub New()
        InitializeComponent()

        ' Must follow InitializeComponent, because the radio buttons it pairs with values are
        ' created there.
        EternityFinanzrating = New BaseCtrl.RadioCollection(Of Boolean)
        EternityFinanzrating.add(RadioButton1, False)
        EternityFinanzrating.add(RadioButton2, True)

        Basics.ResourceCulture.Handle(Me)
    End Sub

    Public Sub SetCurrency(ByVal currency As teldarel.common.currency, ByVal data As SaniDocument)
        ' Cleared first, so if reading currency.text fails, the form no longer refers to the
        ' previous document.
        m_data = Nothing

        Me.cur1.Text = currency.text
        Me.cur2.Text = currency.text
        Me.cur3.Text = currency.text
        Me.cur5.Text = currency.text

        m_data = data
        Me.DoubleBox1.SetPercentValue(data.data.Zinsstruktur.EUR1Y)
        Me.DoubleBox3.SetPercentValue(data.data.Zinsstruktur.EUR3Y)
        Me.DoubleBox5.SetPercentValue(data.data.Zinsstruktur.EUR5Y)
        Me.DoubleBox10.SetPercentValue(data.data.Zinsstruktur.EUR10Y)
        Me.Zinszuschlag.SetPercentValue(data.data.Zinsstruktur.Zinsaufschlag)
    End Sub

    Public Sub GetData(ByVal data As SaniDocument)
        Me.DoubleBox1.GetPercentValue(data.data.Zinsstruktur.EUR1Y)
        Me.DoubleBox3.GetPercentValue(data.data.Zinsstruktur.EUR3Y)
        Me.DoubleBox5.GetPercentValue(data.data.Zinsstruktur.EUR5Y)
        Me.DoubleBox10.GetPercentValue(data.data.Zinsstruktur.EUR10Y)
        Me.Zinszuschlag.GetPercentValue(data.data.Zinsstruktur.Zinsaufschlag)

    End Sub

    Private Sub Berechnen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub DateTimePicker1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker1.ValueChanged
        If m_data IsNot Nothing Then
            ' Only the handover date is written at once; the rate boxes reach the document only
            ' through GetData.
            m_data.sp.uebergabetag = Me.DateTimePicker1.Value
        End If
    End Sub

    Private Sub DateTimePicker1_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DateTimePicker1.Validating

    End Sub

    Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        ' Fetched from Central on each call under the Sole.Translator key; each control text is
        ' then looked up by its "VC." key.
        Dim Translator As ILocalizeString = Central.Instance.Get(Of ILocalizeString)(Sole.Translator)
        Me.GroupBox2.Text = Translator.Item("VC.Investor")
        Me.Label11.Text = Translator.Item("VC.EkzufuhrInvestor")
        Me.Label15.Text = Translator.Item("VC.ZuflussGesellschafter")
        Me.Label16.Text = Translator.Item("VC.AnteilAmUnternehmen")
        Me.Label12.Text = Translator.Item("VC.SanierungsaufwandSonstiges")
        Me.Label7.Text = Translator.Item("VC.SanierungsaufwandBeratung")
        Me.GroupBox3.Text = Translator.Item("VC.Kreditbewertung")
        Me.Label2.Text = Translator.Item("VC.AusfallwahrscheinlichkeitNachSanierungsperiode")
        Me.RadioButton2.Text = Translator.Item("VC.gemFinanzrating")
        Me.RadioButton1.Text = Translator.Item("VC.wieSimulation")
        Me.Label1.Text = Translator.Item("VC.Übergabezeitpunkt")
        Me.IndikatorExpectedLoss.Text = Translator.Item("VC.IndikatorExpectedLoss")
        Me.Label10.Text = Translator.Item("VC.Zinszuschlag")
        Me.GroupBox4.Text = Translator.Item("VC.WeitereEinstellungen")
        Me.Label26.Text = Translator.Item("VC.SteuersatzSanierungserträge")
    End Sub

End Class
