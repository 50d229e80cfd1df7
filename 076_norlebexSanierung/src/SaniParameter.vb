Imports System.Xml.Serialization

Public Class SaniParameter

    ''' <summary>
    ''' für Sanierung reichen die Finanzierungskosten des Planjahres.
    ''' Der Zinssatz für die aufgelaufenen Finanzierungskosten wird
    ''' in der Sanierungsrechnung mit diesem Prozentsatz angepasst.
    ''' </summary>
    ''' <remarks>
    ''' Dieser Parameter ist für die Sanierungsrechnung sehr wichtig. 
    ''' Liegt das Ausgabejahr nicht im Planungshorizont so sind die 
    ''' aufgelaufenen Finanzierungskosten dieses Jahres um den Betrag 
    ''' anzupassen.
    ''' </remarks>
    Public Zinsanpassung_Planjahr As Double

    ''' <summary>
    ''' Wird später entweder aus Kosten oder als Prozentsatz ermittelt
    ''' </summary>
    Public Beratung As Double
    ''' <summary>
    ''' Für die Sanierungsrechnung reicht ein pauschaler Betrag.
    ''' </summary>
    Public Sonstiges As Double
    ''' <summary>
    ''' Prozentsatz (nicht in %)
    ''' </summary>
    Public EKZInvestor As Double

    ''' <summary>
    ''' Prozentsatz (nicht in %)
    ''' </summary>
    Public AnteilAmUnternehmen As Double

    Public ZuflussGesellschafter As Double

    ''' <summary>
    ''' Aktivierung des Fondselementes
    ''' </summary>
    Public IndikatorExpectedLoss As Boolean

    ''' <summary>
    ''' Aktivierung der Eternity-Kennzahlen
    ''' </summary>
    Public EternityFinanzrating As Boolean

    ''' <summary>
    '''  Steuersatz für die Sanierungsrechnung
    ''' </summary>
    Public SaniSteuersatz As Double

    ''' <summary>
    ''' Zero ticks means unset, for example after deserialization without this element.
    ''' </summary>
    Private m_uebergabetag As Date
    Public Property uebergabetag() As Date
        Get
            ' The unset value is replaced on read by the same default the constructor sets.
            If m_uebergabetag.Ticks = 0 Then
                m_uebergabetag = New Date(2008, 1, 1)
            End If
            Return m_uebergabetag
        End Get
        Set(ByVal Value As Date)
            m_uebergabetag = Value
        End Set
    End Property

    Public Sub New()
        ' Expected-loss indicator is on by default; the other flags default to False.
        IndikatorExpectedLoss = True
        uebergabetag = New Date(2008, 1, 1)
    End Sub

    ''' <summary>
    ''' Day offset from stichtag to the handover date, as a fraction of the year starting at
    ''' stichtag (365 or 366 days). Example: 73 days later in a 365-day year gives 0.2. A
    ''' handover date before stichtag gives a negative value.
    ''' </summary>
    Public Function Ueberhang(ByVal stichtag As Date) As Double
        ' adjusteur für Ist / Plan 
        Return (uebergabetag - stichtag).TotalDays / (stichtag.AddYears(1) - stichtag).TotalDays
    End Function

End Class
