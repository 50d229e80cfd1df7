''' <summary>
''' Goodwill impairment test of one participation (as FormImpairment shows it):
''' ökonomisches EK = EK * (1 + Verkehrskorrektur); Goodwill = Bilanzwertansatz - sonstige immaterielle
''' VG - EK; Fair Value = Max(ökonomisches EK, Netto-Veräußerungspreis); Nutzungswert = Unternehmenswert
''' * (1 - Abschlag); erzielbarer Betrag = Max(Fair Value, Nutzungswert); Impairment = Bilanzwertansatz
''' - erzielbarer Betrag (not below 0), first on the goodwill, the rest (DGNG) on the other intangibles.
''' ek = bilanzielles Eigenkapital, uw = Unternehmenswert (vor oder nach Steuern).
''' </summary>
<Serializable()>
Public Class Impairment
    Public verkehrskorrektur As Double
    Public abschlag As Double
    Public nettopreis As Double
    Public bilanzwertansatz As Double
    Public immVM As Double
    Public nachsteuer As Boolean

    Public Function OekonomischesEK(ByVal ek As Double) As Double
        Return ek * (1 + verkehrskorrektur)
    End Function

    Public Function Goodwill(ByVal ek As Double) As Double
        Return bilanzwertansatz - immVM - ek
    End Function

    Public Function FairValue(ByVal ek As Double) As Double
        Return Math.Max(OekonomischesEK(ek), nettopreis)
    End Function

    Public Function Nutzungswert(ByVal uw As Double) As Double
        Return uw * (1 - abschlag)
    End Function

    Public Function ErzielbarerBetrag(ByVal ek As Double, ByVal uw As Double) As Double
        Return Math.Max(FairValue(ek), Nutzungswert(uw))
    End Function

    Public Function Impairment(ByVal ek As Double, ByVal uw As Double) As Double
        Return Math.Max(0, bilanzwertansatz - ErzielbarerBetrag(ek, uw))
    End Function

    Public Function ImpairmentGoodwill(ByVal ek As Double, ByVal uw As Double) As Double
        Return Math.Min(Impairment(ek, uw), Math.Max(0, Goodwill(ek)))
    End Function

    ''' <summary>Impairment the goodwill does not cover (durch Goodwill nicht gedeckt).</summary>
    Public Function DGNGImpairment(ByVal ek As Double, ByVal uw As Double) As Double
        Return Impairment(ek, uw) - ImpairmentGoodwill(ek, uw)
    End Function

    Public Function RestGoodwill(ByVal ek As Double, ByVal uw As Double) As Double
        Return Goodwill(ek) - ImpairmentGoodwill(ek, uw)
    End Function

    Public Function RestImmVM(ByVal ek As Double, ByVal uw As Double) As Double
        Return immVM - DGNGImpairment(ek, uw)
    End Function

    Public Function Comment(ByVal ek As Double, ByVal uw As Double, ByVal currency As teldarel.common.currency, ByVal jahr As String) As String
        Dim imp As Double = Impairment(ek, uw)
        Dim betrachtung As String = If(nachsteuer, "Nachsteuerbetrachtung", "Vorsteuerbetrachtung")
        If imp <= 0 Then
            Return String.Format("{0} ({1}): Der erzielbare Betrag von {2} deckt den Bilanzwertansatz von {3}; es ist kein Impairment erforderlich.",
                jahr, betrachtung, currency.Format(ErzielbarerBetrag(ek, uw)), currency.Format(bilanzwertansatz))
        End If
        Dim s As String = String.Format("{0} ({1}): Der erzielbare Betrag von {2} liegt unter dem Bilanzwertansatz von {3}; es ist ein Impairment von {4} erforderlich, davon {5} auf den Goodwill.",
            jahr, betrachtung, currency.Format(ErzielbarerBetrag(ek, uw)), currency.Format(bilanzwertansatz), currency.Format(imp), currency.Format(ImpairmentGoodwill(ek, uw)))
        If DGNGImpairment(ek, uw) > 0 Then
            s &= String.Format(" Der Goodwill deckt {0} nicht; dieser Betrag mindert die sonstigen immateriellen Vermögensgegenstände.", currency.Format(DGNGImpairment(ek, uw)))
        End If
        Return s
    End Function
End Class
