' Distributes one document's valuation parameters, currency, latest actual statement and plan
' statements to the form's child boxes, and sets which optional boxes are visible.
Imports uw = norlebex.UWert
Imports bew = norlebex.uprofil.controls
Imports data = teldarel.data
Imports fmt = Evdavik.Formatting
Imports sys = System
Imports dx = Evdavik.Documents
Imports fo = Evdavik.Basics
Imports sc = Evdavik.Controls
Imports Evdavik.Services

Public Class FormUwParameterDCF

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each call reads everything from the given document, so the boxes show only that document's
    ''' data.
    ''' </summary>
    Public Sub SetDocument(ByVal doc As dx.IDocument, ByVal ekk As EKKMethods, ByVal fkk As FKKMethods)
        Dim uwp = doc.UWParameter
        Dim cur = doc.Currency
        Dim ist As data.Jahresabschluss = doc.IstJahresabschluesse.letzter
        ' The plan must hold at least one entry, because plan(0) is read below; with a first phase
        ' of 5 and 3 plan entries, variation receives 5 + 3 + 1 = 9.
        Dim plan As data.Jahresabschluesse = doc.PlanJahresabschluesse

        'growth phases (terminal value: phase 2)
        BoxWachstum1.SetData(doc.WachstumsParameter)
        'terminal value
        WACC.SetData(doc, uwp, doc.WachstumsParameter, ist, cur, ekk, fkk)

        SEQ.SetData(uwp, cur)
        ' Visibility comes from a shared setting, not from the document.
        SEQ.Visible = UnternehmenswertParameter.UseSAQ

        'variation
        BoxVariation.SetData(uwp, plan(0).enddate, doc.WachstumsParameter.LaengePhase1 + plan.Length + 1)
        'simulation
        BoxSimulation1.SetData(uwp, plan.erster)

        BoxRisikoprofil1.SetData(uwp.Risikoprofil)
        ' As with SEQ, a shared switch decides whether the risk profile box is shown.
        BoxRisikoprofil1.Visible = UnternehmenswertParameter.UseRisikoprofil
        BoxNBV.SetDocument(uwp, cur, ist)
    End Sub
End Class
