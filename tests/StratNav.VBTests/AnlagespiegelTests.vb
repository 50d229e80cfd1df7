' Checks how an asset's depreciation, investment and book value develop over the yearly intervals
' of an AnlageIntervalle, and that the asset form shows an asset assigned to it. Every calculation
' test builds the same asset with NeueAnlage and reads one year's result from CalculateUpTo. The
' form test fills the form's grid through its anlage setter.
Imports norlebex.Anlagespiegel

Public Class AnlagespiegelTests

	''' <summary>
	''' Acquisition cost and opening book value are both 1000 with a 10 % rate, so yearly amounts
	''' come out as round numbers. The asset starts at the first balance interval.
	''' </summary>
	Private Shared Function NeueAnlage(typ As Anlage.Abschreibungstyp, ai As AnlageIntervalle) As Anlage
		Return New Anlage() With {.bezeichnung = "Pumpe", .bilanzposition = "technischeAnlagen", .anfang = ai.Bilanzintervalle(0).anfang,
			.AHKAnfang = 1000, .BWAnfang = 1000, .Abschreibung = typ, .afaPercent = 0.1}
	End Function

	<Fact>
	Public Sub LineareAbschreibungVonAHKProJahr()
		Dim ai As New AnlageIntervalle(Nothing, 3)
		Dim a = NeueAnlage(Anlage.Abschreibungstyp.AHKAnfang, ai)
		' Index 2 is the third interval. Linear depreciation takes 10 % of the acquisition cost,
		' 100 each year, so the book value falls to 1000 − 3 × 100 = 700 while the acquisition
		' cost stays at 1000.
		Dim jahr3 = ai.CalculateUpTo(New AnlageIndex() With {.index = 2}, a, Nothing)
		Assert.Equal(100, jahr3.Abschreibung, 6)
		Assert.Equal(700, jahr3.BWEnde, 6)
		Assert.Equal(1000, jahr3.AHKEnde, 6)
	End Sub

	<Fact>
	Public Sub DegressiveAbschreibungVomBuchwert()
		Dim ai As New AnlageIntervalle(Nothing, 3)
		Dim a = NeueAnlage(Anlage.Abschreibungstyp.BWAnfang, ai)
		Dim jahr3 = ai.CalculateUpTo(New AnlageIndex() With {.index = 2}, a, Nothing)
		' Declining depreciation takes 10 % of each year's opening book value: 100 (to 900), then
		' 90 (to 810), then 81, which ends the third year at 729.
		Assert.Equal(81, jahr3.Abschreibung, 6)
		Assert.Equal(729, jahr3.BWEnde, 6)
	End Sub

	<Fact>
	Public Sub InvestitionsregelErsetztAfa()
		Dim ai As New AnlageIntervalle(Nothing, 2)
		Dim a = NeueAnlage(Anlage.Abschreibungstyp.AHKAnfang, ai)
		a.investitionsregel = True
		a.InvestitionAfa = 1
		Dim jahr2 = ai.CalculateUpTo(New AnlageIndex() With {.index = 1}, a, Nothing)
		' year 1: AfA 100 reinvested (AHK 1100); year 2: AfA 10% of 1100 = 110, reinvested
		Assert.Equal(110, jahr2.Investition, 6)
		' Each year's depreciation is reinvested in full, so the book value never drops below its
		' opening 1000.
		Assert.Equal(1000, jahr2.BWEnde, 6)
		Assert.Equal(1210, jahr2.AHKEnde, 6)
	End Sub

	<Fact>
	Public Sub FormularZeigtDieAnlageNachDerZuweisung()
		Dim ai As New AnlageIntervalle(Nothing, 3)
		Dim a = NeueAnlage(Anlage.Abschreibungstyp.Manuell, ai)
		a(ai.Bilanzintervalle(1).anfang).investition = 50
		' The design-time translator is put into the Central registry before the form is built,
		' just as LoadCatalogue does in the checklist tests.
		Evdavik.Central.Instance.Set(Of Evdavik.ILocalizeString)(Evdavik.Sole.Translator, New Evdavik.GlobalRes.DesignTimeStrings())
		Dim f As New FormAnlageGeneric(False) With {.AnlageIntervalle = ai}
		' assigned without the outer lock ToForm holds, so the setter writes its rows into a filled table
		f.anlage = a
		' The second grid's data view has one row per interval (3), and row 1 shows the manual
		' investment of 50 set on the second interval.
		Dim dv = CType(CType(f.Controls.Find("DataGrid2", True)(0), System.Windows.Forms.DataGrid).DataSource, System.Data.DataView)
		Assert.Equal(3, dv.Count)
		Assert.Equal(50.0, CDbl(dv(1)("InvestitionManuell")))
		Assert.Equal(50.0, f.anlage(ai.Bilanzintervalle(1).anfang).investition)
	End Sub

End Class
