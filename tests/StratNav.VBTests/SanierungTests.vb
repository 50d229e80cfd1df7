Imports Evdavik.Aggr
Imports Evdavik.Documents
Imports norlebex.Sanierung

''' <summary>076 norlebex.Sanierung (VB): the restructuring data of a document.</summary>
Public Class SanierungTests

	''' <summary>
	''' An older document keeps its plan adjustments in the restructuring data under the old line
	''' names; loading it moves them into the adjustment store under the fluctuation names.
	''' </summary>
	<Fact>
	Public Sub AlteAnpassungenWandernBeimLadenInDenDreieckSpeicher()
		Dim t As New DocTemplate()
		t.RegisterExtension(New SaniExtension())
		Dim alt As New XMLBasedDocument(t)
		Dim sd As SaniData = alt.Get(Sani.Data)
		sd.SaniAnpassungen = New SaniAnpassungen()
		sd.SaniAnpassungen.anpassungen.Add(New SaniAnpassung() With {.MemberName = "umsatz", .minimum = -0.2, .maximum = 0.1})
		sd.SaniAnpassungen.anpassungen.Add(New SaniAnpassung() With {.MemberName = "ForderungenLuL", .normal = 0.05})
		alt.XmlDocument = New System.Xml.XmlDocument()
		alt.XmlDocument.AppendChild(alt.XmlDocument.CreateElement("Unternehmen"))
		alt.SaveData()

		Dim doc As New XMLBasedDocument(t)
		Using s As New MemoryStream()
			alt.XmlDocument.Save(s)
			s.Position = 0
			doc.Load(s, "alt")
		End Using
		doc.LoadData()

		Dim dreieck As SaniAnpassungen = doc.Get(Basics.DREIECK)
		Assert.Equal(-0.2, dreieck("menge").minimum, 9)
		Assert.Equal(0.1, dreieck("menge").maximum, 9)
		Assert.Equal(0.05, dreieck("debitoren").normal, 9)
		Assert.Null(doc.Get(Sani.Data).SaniAnpassungen)
	End Sub

	''' <summary>An unknown reference year on the plan that is the last statement falls back to the year before it, not to the plan itself.</summary>
	<Fact>
	Public Sub UnbekanntesRefjahrFaelltAufDasVorjahrZurueck()
		Dim ist As New teldarel.data.Jahresabschluss() With {.enddate = New Date(2020, 12, 31)}
		Dim plan As New teldarel.data.Jahresabschluss() With {.enddate = New Date(2021, 12, 31)}
		Dim refjahr As String = "1999"
		Evdavik.Central.Instance.Set(Of Evdavik.ILocalizeString)(Evdavik.Sole.Translator, New Evdavik.GlobalRes.DesignTimeStrings())
		Using c As New PlanReferenceControl()
			Assert.Same(ist, c.SetReference({ist, plan}, refjahr, plan))
		End Using
		Assert.Equal("2020", refjahr)
	End Sub

End Class
