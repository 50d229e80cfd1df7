' Renders a risk indicator table for a restructuring simulation from the Findings held by a
' SaniDocument. SetData must supply the document before RenderTable runs. RenderTable reads the
' confidence level, lays out title and header rows, and fills each indicator row with four columns
' built from the parallel years and alt arrays: the first and last simulated period for
' alternative 0, then the same for alternative 1. A second block lists mean values in the same
' column layout. Missing results become empty cells, and without findings only a notice is drawn.
Imports Evdavik
Imports Evdavik.DropZone
Imports Evdavik.Elements.Table
Imports Evdavik.Render
Imports Evdavik.Aggr
Imports Evdavik.Sim
Imports teldarel.data
Imports teldarel.common
Imports teldarel.MJPlanung

Public Class RenderRisikoKennzahlen
    Inherits TableRenderInfo

    ''' <summary>
    ''' Source of the simulation findings, the plan and prior-year statements, and the currency
    ''' formatting; it is set only through SetData.
    ''' </summary>
    Private data As SaniDocument


    ''' <summary>
    ''' Period index for each data column; RenderTable overwrites these initial values once the
    ''' period count is known.
    ''' </summary>
    Protected years() As Integer = {0, 1, 0, 1}
    ''' <summary>
    ''' Alternative for each data column, parallel to years: columns one and two read alternative 0
    ''' and sit under the VC.OhneSanierung header, while columns three and four read alternative 1
    ''' under VC.MitSanierung.
    ''' </summary>
    Protected alt() As Integer = {0, 0, 1, 1}

    ''' <summary>
    ''' Rendert einen Simulationsbericht.
    ''' </summary>
    Public Overrides Sub RenderTable(ByVal r As RenderLayoutArgs)

        ' SetData has to run first, because RenderTable has no other source for the findings.
        If (data Is Nothing) Then
            Throw New ArgumentNullException("RenderRisikokennzahlen-data")
        End If

        ' The level requested for the key "cockpit" drives the quantile-based rows (RAC, equity
        ' coverage, liquidity need, rating) and appears in the header through the VC.Niveau format
        ' string.
        Dim niveau As Double = evdavik.Central.Instance.get(Of Framework.Simulation.INiveausRequested)(Framework.Simulation.Sole.NiveausRequested)("cockpit")

        Dim finding As Findings = _
            data.Sim

        table = New TableDef

        ' Without findings the table is a single centred cell holding a localized notice, sized
        ' just under the page width, and rendering stops there.
        If (finding Is Nothing) Then
            Me.table.align = ContentAlignment.MiddleCenter
            Me.table.AddRow.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.KeineSimulation"))
            Me.table.Columns(0).fixedwidth = r.pagewidth - 5

            Me.table.Render(r.g)

            Return
        End If

        ' Columns compare the first and last simulated period; with MaxPeriods = 5, years becomes
        ' {0, 4, 0, 4}, and the headers below show the plan end year Y and Y + 4.
        years = New Integer() {0, finding.MaxPeriods - 1, 0, finding.MaxPeriods - 1}

        Me.table.align = ContentAlignment.TopLeft
        Dim r1 As TableRow = table.AddRow(New TableRow)
        r1.CopyProperties(TableStyles.Title)
        ' The title spans all five columns, which are the label column plus four data columns.
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Risikokennzahlen") + " " + data.planung.jahrgang).colspan = 5

        r1 = table.AddRow
        r1.CopyProperties(TableStyles.Header)
        r1.AddCell(String.Format(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Niveau"), niveau), False)
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.OhneSanierung")).colspan = 2
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.MitSanierung")).colspan = 2
        r1.isheader = True

        r1 = table.AddRow()
        r1.CopyProperties(TableStyles.Header)

        ' An empty label cell comes first, then the end year and the end year plus MaxPeriods - 1
        ' for each alternative, matching the years array.
        r1.AddCell()
        With data.planung.enddate
            r1.AddCell(.Year)
            r1.AddCell(.Year + finding.MaxPeriods - 1)

            r1.AddCell(.Year)
            r1.AddCell(.Year + finding.MaxPeriods - 1)
        End With
        r1.isheader = True

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.WahrscheinlichkeitIlliquiditaet"))

        Dim c As TableCell
        Dim item As Sim.Likeliness
        ' Each probability row looks up a likeliness by name, period and alternative and shows its
        ' probability as a percentage with one decimal, so 0.0234 becomes 2.3%; a missing entry
        ' leaves the cell empty.
        For i As Integer = 0 To Years.Length - 1
            item = finding.Likeliness("Illiquiditaet", years(i), alt(i))
            If IsNothing(item) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(String.Format("{0:0.0%}", CType(item, Global.Evdavik.DropZone.likeliness).probability))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.WahrscheinlichkeitUeberschuldung"))


        For i As Integer = 0 To Years.Length - 1
            item = finding.Likeliness("Ueberschuldung", years(i), alt(i))
            If IsNothing(item) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(String.Format("{0:0.0%}", CType(item, Global.Evdavik.DropZone.likeliness).probability))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.WahrscheinlichkeitInsolvenz"))

        For i As Integer = 0 To Years.Length - 1
            item = finding.Likeliness("Insolvenz", years(i), alt(i))
            If IsNothing(item) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(String.Format("{0:0.0%}", CType(item, Global.Evdavik.DropZone.likeliness).probability))
            End If
            c.align = ContentAlignment.MiddleRight
        Next


        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.UnbedingterEigenkapitalbedarf(RAC)1Jahr"))

        Dim result As Result
        For i As Integer = 0 To Years.Length - 1
            result = finding.Result("ErgebnisVorSteuer", years(i), alt(i))
            If IsNothing(result) Then
                c = r1.AddCell("")
            Else
                ' RAC_ turns the pre-tax result distribution into a capital need: the negated
                ' quantile at niveau, floored at zero.
                c = r1.AddCell(data.currency.format(SaniDocument.RAC_(niveau, result)))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Eigenkapitaldeckung"))

        Dim ek As Double
        Dim ekresult As Result

        For i As Integer = 0 To Years.Length - 1

            result = finding.Result("ErgebnisVorSteuer", years(i), alt(i))
            If IsNothing(result) Then
                c = r1.AddCell("")
            Else
                ' Equity coverage divides the equity at the start of the period by the RAC; for a
                ' period t > 0 that start is the mean equity simulated for t - 1 in the same
                ' alternative, so years(i) = 4 reads period 3.
                If years(i) > 0 Then
                    ekresult = finding.Result("Eigenkapital", years(i) - 1, alt(i))
                    ek = Double.NaN
                    If ekresult IsNot Nothing Then
                        ek = CType(ekresult, Global.Evdavik.DropZone.Summary).mw
                    End If
                Else
                    ' Period 0 has no simulated predecessor, so its equity comes from the last
                    ' actual statement.
                    ek = data.vorjahr("eigenkapital")
                End If

                ' NaN marks a missing equity value and yields an empty cell instead of a
                ' percentage.
                If Double.IsNaN(ek) Then
                    c = r1.AddCell("")
                Else
                    c = r1.AddCell(String.Format("{0:0.0%}", ek / SaniDocument.RAC_(niveau, result)))
                End If
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Liquiditaetsbedarf"))

        ' One Risikokennzahlen instance serves all columns; year and alternative are reset before
        ' each LiquiditaetsBedarf call.
        Dim rko As New Risikokennzahlen(data.doc)
        Dim lb As Double
        For i As Integer = 0 To Years.Length - 1
            rko.year = Years(i)
            rko.alternative = alt(i)
            lb = rko.LiquiditaetsBedarf(niveau)

            ' A NaN liquidity need gives an empty cell that keeps the default alignment.
            If Double.IsNaN(lb) Then
                c = r1.AddCell()
            Else
                c = r1.AddCell(data.currency.format(lb))
                c.align = ContentAlignment.MiddleRight
            End If

        Next


        r1 = table.AddRow
        ' The row label appends the text the document holds under VC.WACC/WACCTypeText.
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.WACC") & data.doc("VC.WACC/WACCTypeText"))

        Dim wacc As Double
        For i As Integer = 0 To Years.Length - 1

            ' The WACC is read from a likeliness entry, so its probability field is shown as the
            ' rate.
            If finding.Likeliness("WACC", years(i), alt(i)) IsNot Nothing Then
                wacc = CType(finding.Likeliness("WACC", years(i), alt(i)), Global.Evdavik.DropZone.likeliness).probability
                c = r1.AddCell(String.Format("{0:0.0%}", (wacc)))
                c.align = ContentAlignment.MiddleRight
            Else
                r1.AddCell()
            End If
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Unternehmenswert(zum Anfang des Bilanzjahres)"))

        ' Enterprise value is a single figure per alternative rather than per period: the mean
        ' goes into the first column of each pair, and the second column stays empty.
        If finding.Result("UnternehmenswertOhneSanierung") IsNot Nothing Then
            c = r1.AddCell(data.currency.format((CType(finding.Result("UnternehmenswertOhneSanierung"), Global.Evdavik.DropZone.Summary).mw)))
            c.align = ContentAlignment.MiddleRight
        Else
            r1.AddCell()
        End If
        r1.AddCell()

        If finding.Result("UnternehmenswertMitSanierung") IsNot Nothing Then
            c = r1.AddCell(data.currency.format((CType(finding.Result("UnternehmenswertMitSanierung"), Global.Evdavik.DropZone.Summary).mw)))
            c.align = ContentAlignment.MiddleRight
        Else
            r1.AddCell()
        End If
        r1.AddCell()

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Finanzrating"))

        Dim resultat As Result
        For i As Integer = 0 To Years.Length - 1
            resultat = finding.Result("Finanzrating", years(i), alt(i))
            If IsNothing(resultat) Then
                c = r1.AddCell("")
            Else
                ' The rating shows the quantile at niveau with two decimals rather than the mean.
                c = r1.AddCell(CType(resultat, Global.Evdavik.DropZone.Summary).Quantilwert(niveau).ToString("0.00"))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        ' The second block repeats the header layout and shows the means of the summary results
        ' for the same period and alternative columns.
        r1 = table.AddRow(New TableRow)
        r1.CopyProperties(TableStyles.Title)
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Mittelwerte")).colspan = 5
        r1 = table.AddRow
        r1.CopyProperties(TableStyles.Header)
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Mittelwerte"))
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.OhneSanierung")).colspan = 2
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.MitSanierung")).colspan = 2
        r1.isheader = True

        r1 = table.AddRow()
        r1.CopyProperties(TableStyles.Header)
        r1.AddCell()
        With data.planung.enddate
            r1.AddCell(.Year)
            r1.AddCell(.Year + finding.MaxPeriods - 1)

            r1.AddCell(.Year)
            r1.AddCell(.Year + finding.MaxPeriods - 1)
        End With

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.EigenkapitalquoteWirtschaftlichBereinigt"))

        For i As Integer = 0 To Years.Length - 1
            result = finding.Result("eigenkapitalquotewirtschaftlichbereinigt", years(i), alt(i))
            If IsNothing(result) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(String.Format("{0:0.0%}", CType(result, Global.Evdavik.DropZone.Summary).mw))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.EBIT"))

        For i As Integer = 0 To Years.Length - 1
            result = finding.Result("EBIT", years(i), alt(i))
            If IsNothing(result) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(data.currency.format(CType(result, Global.Evdavik.DropZone.Summary).mw))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.GewinnVorSteuer"))

        For i As Integer = 0 To Years.Length - 1
            result = finding.Result("ErgebnisVorSteuer", years(i), alt(i))
            If IsNothing(result) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(data.currency.format(CType(result, Global.Evdavik.DropZone.Summary).mw))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.CapitalEmployed(CE)"))

        For i As Integer = 0 To Years.Length - 1
            result = finding.Result("betriebsnotwendigesVermoegenCE", years(i), alt(i))
            If IsNothing(result) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(data.currency.format(CType(result, Global.Evdavik.DropZone.Summary).mw))
            End If
            c.align = ContentAlignment.MiddleRight
        Next

        r1 = table.AddRow
        r1.AddCell(evdavik.Central.Instance.get(Of ILocalizeString)(Sole.Translator)("VC.Nettobankverbindlichkeiten"))

        For i As Integer = 0 To Years.Length - 1
            result = finding.Result("nettobankverbindlichkeiten", years(i), alt(i))
            If IsNothing(result) Then
                c = r1.AddCell("")
            Else
                c = r1.AddCell(data.currency.format(CType(result, Global.Evdavik.DropZone.Summary).mw))
            End If
            c.align = ContentAlignment.MiddleRight
        Next


        TableStyles.DefaultTableFrame(Me.table)
        Me.table.KeepAllTogether()
        table.Render(r.g)
        Me.table.usefullwidth(r.g, r.pagewidth)

    End Sub

    ''' <summary>
    ''' Must be called before RenderTable; the document is only stored here, and nothing is read
    ''' from it until rendering.
    ''' </summary>
    Public Sub SetData(ByVal data As SaniDocument)
        Me.data = data
    End Sub

End Class
