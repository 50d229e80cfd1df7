' Holds the assets of a plan, reports changes through AnlageAdded and AnlageDeleted, and turns the
' list into per-year sums by balance-sheet or depreciation position. AddAnlage and the Anlagen
' setter subscribe the inventory to each asset's Deleted event, so an asset that deletes itself is
' removed and reported. The summing methods let an AnlageItem choose the assets and widen the
' interval calendar with each match's start date before reading the value. Problems in
' ApplyLeasing and the revenue-dependency queries are shown to the user in message boxes instead
' of being thrown.
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports Evdavik.Aggr
Imports Evdavik.Services
Imports teldarel.data

Public Class Anlageinventar

	Public Delegate Sub AnlageAddedEventHandler(k As Anlage)
	Public Event AnlageAdded As AnlageAddedEventHandler

	Public Delegate Sub AnlageDeletedEventHandler(k As Anlage)
	Public Event AnlageDeleted As AnlageDeletedEventHandler

	Protected m_Anlagen As New List(Of Anlage)


	Sub New()
	End Sub

	Sub New(ByVal Anlagen As IEnumerable(Of Anlage))
		m_Anlagen = New List(Of Anlage)(Anlagen)
	End Sub

	''' <summary>
	''' Copies each asset through its Clone but adds the copies straight to the list, so no
	''' AnlageAdded is raised and their Deleted events do not reach the new inventory.
	''' </summary>
	Public Function Clone() As Anlageinventar
		Dim toReturn As New Anlageinventar()
		For Each toClone In m_Anlagen
			toReturn.m_Anlagen.Add(toClone.Clone())
		Next
		Return toReturn
	End Function

	''' <summary>
	''' Seeds four generic positions labelled through CulturePositionLabel; technical equipment is
	''' added when the actual-year template has it, otherwise mobile fixed assets only if that
	''' template exists, never both.
	''' </summary>
	Public Sub GenericPositions()

		Dim actanlage As New Anlage()

		actanlage.Generic = True
		actanlage.bilanzposition = "konzessionen"
		actanlage.bezeichnung = CulturePositionLabel.GetLabel(actanlage.bilanzposition)
		AddAnlage(actanlage)

		actanlage = New Anlage()
		actanlage.Generic = True
		actanlage.bilanzposition = "immobileSA"
		actanlage.bezeichnung = CulturePositionLabel.GetLabel(actanlage.bilanzposition)
		AddAnlage(actanlage)

		Dim isttemplate As Evdavik.Properties.ProviderTemplate = _GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).isttemplate
		If isttemplate.GetTemplate("technischeAnlagen") IsNot Nothing Then
			actanlage = New Anlage()
			actanlage.Generic = True
			actanlage.bilanzposition = "technischeAnlagen"
			actanlage.bezeichnung = CulturePositionLabel.GetLabel(actanlage.bilanzposition)
			AddAnlage(actanlage)
		ElseIf isttemplate.GetTemplate("mobileSA") IsNot Nothing Then
			actanlage = New Anlage()
			actanlage.Generic = True
			actanlage.bilanzposition = "mobileSA"
			actanlage.bezeichnung = CulturePositionLabel.GetLabel(actanlage.bilanzposition)
			AddAnlage(actanlage)
		End If

		actanlage = New Anlage()
		actanlage.Generic = True
		actanlage.bilanzposition = "geleisteteAnzahlungenSA"
		actanlage.bezeichnung = CulturePositionLabel.GetLabel(actanlage.bilanzposition)
		AddAnlage(actanlage)
	End Sub

	''' <summary>
	''' Linear search; the first asset with this id wins, and Nothing is returned when none has it.
	''' </summary>
	Default Public ReadOnly Property Anlage(id As String) As Anlage
		Get
			For Each k In m_Anlagen
				If (k.id = id) Then
					Return k
				End If
			Next
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property Anlagebyname(name As String) As Anlage
		Get
			For Each k In m_Anlagen
				If (k.bezeichnung = name) Then
					Return k
				End If
			Next
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Serialized as repeated Anlage elements; the getter builds a new array each time, so changing
	''' that array leaves the inventory unchanged.
	''' </summary>
	<XmlElement(ElementName:="Anlage")> _
	Public Property Anlagen As Anlage()
		Get
			Return m_Anlagen.ToArray()
		End Get
		Set(value As Anlage())
			' Every current asset is unhooked and reported as deleted before the list is replaced,
			' then each new one is hooked and reported as added; names are not made unique as in
			' AddAnlage.
			If (m_Anlagen IsNot Nothing) Then
				Dim ToRemove As New List(Of Anlage)
				For Each k In m_Anlagen
					RemoveHandler k.Deleted, AddressOf OnDeleted
					ToRemove.Add(k)
				Next
				For Each k In ToRemove
					RaiseEvent AnlageDeleted(k)
				Next
			End If
			m_Anlagen.Clear()
			If (value IsNot Nothing) Then
				m_Anlagen.AddRange(value)
				For Each k In m_Anlagen
					AddHandler k.Deleted, AddressOf OnDeleted
					RaiseEvent AnlageAdded(k)
				Next
			End If
		End Set
	End Property


	''' <summary>
	''' Makes the name unique by appending a counter to the original name: adding Pumpe when Pumpe
	''' and Pumpe(1) exist tries Pumpe(1), then settles on Pumpe(2).
	''' </summary>
	Public Sub AddAnlage(ByVal k As Anlage)

		Dim name = k.bezeichnung
		Dim i = 1
		While Anlagebyname(k.bezeichnung) IsNot Nothing
			k.bezeichnung = String.Format("{0}({1})", name, i)
			i += 1

		End While


		m_Anlagen.Add(k)
		RaiseEvent AnlageAdded(k)
		AddHandler k.Deleted, AddressOf OnDeleted

	End Sub

	''' <summary>
	''' Unhooking first means a later Deleted from this asset no longer reaches the inventory;
	''' AnlageDeleted is raised even if the asset was not in the list.
	''' </summary>
	Public Sub RemoveAnlage(k As Anlage)
		RemoveHandler k.Deleted, AddressOf OnDeleted
		m_Anlagen.Remove(k)
		RaiseEvent AnlageDeleted(k)
	End Sub

	Protected Sub OnDeleted(ByVal k As Anlage)
		RemoveAnlage(k)
	End Sub

	Public Function SumPerBilanzposition(year As PlanIndex, item As AnlageItem, planungen As teldarel.data.Jahresabschluss()) As Double
		Dim toReturn As Double = 0
		' A fresh calendar is built on every call, so dates included here do not leak into other
		' sums.
		Dim ai As New Anlagespiegel.AnlageIntervalle(planungen, 0)
		For Each k In m_Anlagen
			If item.Match(k) Then
				' The calendar has to know the asset's start date before PlanjahrToAnlagejahr and
				' GetItem rely on it.
				ai.IncludeDate(k.anfang)
				toReturn += item.GetItem(k, ai, ai.PlanjahrToAnlagejahr(year.index), planungen)
			End If
		Next
		Return toReturn
	End Function

	Public Function SumPerBilanzposition(year As PlanIndex, item As AnlageItem, ai As AnlageIntervalle) As Double
		Dim sum As Double = 0
		For Each k In m_Anlagen
			If item.Match(k) Then
				ai.IncludeDate(k.anfang)
				sum += item.GetItem(k, ai, ai.PlanjahrToAnlagejahr(year.index), Nothing)
			End If
		Next
		Return sum
	End Function

	Public Function SumPerBilanzpositionUmsatzunabhaengig(year As PlanIndex, item As AnlageItem, ai As AnlageIntervalle) As Double
		Dim sum As Double = 0
		For Each k In m_Anlagen
			If item.Match(k) Then
				' Every matching asset widens the shared calendar, even a revenue-dependent one
				' that is left out of the sum.
				ai.IncludeDate(k.anfang)
				If Not k.Umsatzabhaengig Then
					sum += item.GetItem(k, ai, ai.PlanjahrToAnlagejahr(year), Nothing)
				End If
			End If
		Next
		Return sum
	End Function


	Public Function UmsatzunabhaengigeAnlagen(years As Integer, ai As AnlageIntervalle, le As LeasingWirkungen) As EffectAnlagespiegel.UmsatzunabhaengigeAnlage()

		Dim toReturn As EffectAnlagespiegel.UmsatzunabhaengigeAnlage() = New EffectAnlagespiegel.UmsatzunabhaengigeAnlage(years - 1) {}

		Dim index As PlanIndex
		For index.index = 0 To years - 1
			toReturn(index.index) = New EffectAnlagespiegel.UmsatzunabhaengigeAnlage()
			If le IsNot Nothing Then
				' Leasing effects are copied only for years the leasing table covers; later years
				' keep what a new entry starts with.
				If (index.index < le.Length) Then
					Dim lw = le(index)
					toReturn(index.index).liquideMittel = lw.liquideMittel
					toReturn(index.index).sonstigeAufwaende = lw.sonstigeAufwaende
					toReturn(index.index).sonstigeErtraege = lw.sonstigeErtraege
					toReturn(index.index).sonstigeraufwandLeasing = lw.sonstigerAufwandLeasing
				End If
			End If
			toReturn(index.index).abschreibungenIM = SumPerBilanzpositionUmsatzunabhaengig(index, New AbschreibungsItem("abschreibungenIM"), ai)
			toReturn(index.index).abschreibungenUV = SumPerBilanzpositionUmsatzunabhaengig(index, New AbschreibungsItem("abschreibungenUV"), ai)
			toReturn(index.index).geleisteteAnzahlungenSA = SumPerBilanzpositionUmsatzunabhaengig(index, New BilanzAnlageItem("geleisteteAnzahlungenSA"), ai)
			toReturn(index.index).immobileSA = SumPerBilanzpositionUmsatzunabhaengig(index, New BilanzAnlageItem("immobileSA"), ai)
			toReturn(index.index).konzessionen = SumPerBilanzpositionUmsatzunabhaengig(index, New BilanzAnlageItem("konzessionen"), ai)
			toReturn(index.index).technischeAnlagen = SumPerBilanzpositionUmsatzunabhaengig(index, New BilanzAnlageItem("technischeAnlagen"), ai)
		Next

		Return toReturn

	End Function

	''' <summary>
	''' Assets without a balance-sheet position are skipped after a message; in Visual Basic a
	''' Nothing position also equals the empty string here. The years and calendar arguments are not
	''' used.
	''' </summary>
	Public Function UmsatzabhaengigeAnlagen(years As Integer, ai As AnlageIntervalle) As EffectAnlagespiegel.UmsatzabhaengigeAnlage()
		Dim toReturn As New List(Of EffectAnlagespiegel.UmsatzabhaengigeAnlage)
		For Each k In m_Anlagen
			If Not (k.bilanzposition = "") Then
				If k.Umsatzabhaengig Then
					toReturn.Add(New EffectAnlagespiegel.UmsatzabhaengigeAnlage(k))
				End If
			Else
				MessageBox.Show(String.Format(_CentralServices.Translator(Evdavik.Central.Instance)("VC.AnlageOhneWirkung"), k.bezeichnung))
			End If
		Next

		Return toReturn.ToArray()
	End Function

	Public Function UmsatzabhaengigeAnlagen() As Anlage()
		Dim toReturn As New List(Of Anlage)
		For Each k In m_Anlagen
			If Not (k.bilanzposition = "") Then
				If k.Umsatzabhaengig Then
					toReturn.Add(k)
				End If
			Else
				MessageBox.Show(String.Format(_CentralServices.Translator(Evdavik.Central.Instance)("VC.AnlageOhneWirkung"), k.bezeichnung))
			End If
		Next
		Return toReturn.ToArray()
	End Function


	''' <summary>
	''' Per asset, only the first instrument in the mix is applied, using the asset's state computed
	''' up to the fiscal year in which the leasing begins; each further one only shows a message. A
	''' revenue-dependent asset is skipped with a message when its leasing does not begin on its
	''' start date.
	''' </summary>
	Public Sub ApplyLeasing(mix As teldarel.data.Mix, le As LeasingWirkungen, ai As AnlageIntervalle, planjahre As teldarel.data.Jahresabschluss())
		Dim neueAnlagen As New List(Of Anlage)
		For Each a In m_Anlagen
			If a.Instrumente IsNot Nothing Then
				Dim ok As Boolean = False
				For Each l In a.Instrumente
					If (l.IsInMix(mix)) Then
						If (a.Umsatzabhaengig And Not l.LeasingBeginn.Equals(a.anfang)) Then
							MessageBox.Show(String.Format(_CentralServices.Translator(Evdavik.Central.Instance)("VC.AnlageUmsatzabhängigLeasingNachKaufdatum"), a.bezeichnung, l.bezeichnung))
						ElseIf (Not ok) Then
							Dim gjStart = ai.DateToYear(l.LeasingBeginn)
							a.ApplyLeasing(l, neueAnlagen, le, ai.CalculateUpTo(gjStart, a, planjahre), ai)
							ok = True
						Else
							Dim ix As Integer = 0
							Dim i_mix = CInt(mix)
							' Counts the binary digits of the mix value for the message: 5 is 101
							' in binary, giving ix = 3; a mix of 0 gives 0.
							Do While (i_mix > 0)
								i_mix = i_mix \ 2
								ix += 1
							Loop
							MessageBox.Show(String.Format(_CentralServices.Translator(Evdavik.Central.Instance)("VC.AnlageMixLeasingZuviel"), a.bezeichnung, ix, l.bezeichnung))
						End If
					End If
				Next
			End If
		Next
		' Appended only after the loop because adding to m_Anlagen while enumerating it would
		' throw; these assets bypass AddAnlage, so they get no renaming, no AnlageAdded and no
		' Deleted hook.
		m_Anlagen.AddRange(neueAnlagen)

	End Sub

	Public Sub UpdateGeneric(istjahr As teldarel.data.Jahresabschluss)
		For Each a In m_Anlagen
			a.UpdateGeneric(istjahr)
		Next
	End Sub

End Class
