' Builds a report paragraph that shows an annual financial statement through a single
' RenderIstJahresabschluss child, with up to two modified versions. SetData collects period
' modifications from the document and groups them into ModificationList versions in a fixed order.
' It registers those versions with a ReportJahresabschlussKonfiguration and passes the generated
' document to the child created in the constructor.
Imports norlebex.uprofil
Imports Evdavik
Imports Evdavik.Render
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Aggr

<ReportAttribute("JASanierung", "Sanierung Planung")> _
Public Class JAPlanungSanierung
    Inherits Paragraph

    Protected m_jahr As teldarel.data.Jahresabschluss
    Public Sub New()

        ' The child must stay at index 0, because SetData reaches it through ri.Item(0) and casts
        ' it to RenderIstJahresabschluss.
        Me.Add(New RenderIstJahresabschluss(True, True))

    End Sub

    Public Overloads Overrides Sub SetData(ByVal ri As Paragraph)

        Dim vkns As New ReportJahresabschlussKonfiguration


        Dim zinsmod As Aggr.IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENZINSSATZ.Name)
        Dim userModEK As Aggr.IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION.Name)
        Dim userModKonsolidierung As Aggr.IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN.Name)
        Dim modnorm As Aggr.IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENNORMALIZER.Name)
        Dim expectedValueStatic As Aggr.IPeriodModification = Document("VC.DREIECK.ERWARTUNGSWERT")
        Dim expectedValueDynamic As Aggr.IPeriodModification
        expectedValueDynamic = Evdavik.Services._RIServicesExtension.AoRisikenErwartungswert(Document)

        Dim ekmod As Aggr.IPeriodModification = Document.Get(Of Aggr.IPeriodModification)(UWert.VC.EKMODIFIKATION)

        ' The static version is added only when all four modifications are present; if any of
        ' these lookups returns Nothing, the report holds just the second version or none at all.
        If (Not userModEK Is Nothing) And (Not modnorm Is Nothing) And _
            (Not zinsmod Is Nothing) And (Not userModKonsolidierung Is Nothing) Then
            Dim list As New ModificationList("Statische Massnahmen")

            list.Add(zinsmod)
            list.Add(userModEK)
            list.Add(userModKonsolidierung, 0, 0)

            list.Add(modnorm)
            vkns.addVersion(list)
        End If
        ' The second version requires the static expected value; every other entry is optional and
        ' skipped when absent, while the remaining entries keep the order shown.
        If (Not expectedValueStatic Is Nothing) Then

            Dim list3 As New ModificationList(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("AlleMassnahmen"))
            If (Not userModEK Is Nothing) Then list3.Add(userModEK)
            If (Not userModKonsolidierung Is Nothing) Then list3.Add(userModKonsolidierung, 0, 0)
            list3.Add(expectedValueStatic)
            If Not expectedValueDynamic Is Nothing Then list3.Add(expectedValueDynamic)
            If (Not ekmod Is Nothing) Then list3.Add(ekmod)
            If Not modnorm Is Nothing Then list3.Add(modnorm)


            vkns.addVersion(list3)
        End If


        CType(ri.Item(0), RenderIstJahresabschluss). _
            SetData(vkns.generateJDoc(New Aggr.RDoc(Document)))


    End Sub


End Class
