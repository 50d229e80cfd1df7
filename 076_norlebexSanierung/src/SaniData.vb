' Holds the restructuring inputs serialized with the document, plus a read-only view that combines
' them with the plan, actual and simulation data a report needs. SaniAnlagen pairs a name with an
' attachment list. SaniData keeps these pairs in a case-insensitive dictionary, exposed as an
' array for XML serialization and by name through its default property. SaniDocument wraps an
' IDocument: it takes its SaniData once at construction and fetches everything else from the
' document on each access.
Imports System.Xml.Serialization
Imports System.Linq
Imports Evdavik.Sim
Imports Evdavik.Aggr
Imports Evdavik.Attachments
Imports teldarel.data
Imports teldarel.common
Imports Evdavik.DropZone


Public Class SaniAnlagen

    Public name As String
    Public att As AttList
    Public Sub New()

    End Sub

End Class

Public Class SaniData

    Protected m_parameter As SaniParameter
    Protected m_anpassungen As SaniAnpassungen

    ''' <summary>
    ''' Keys compare case-insensitively, so "Plan" and "plan" address the same entry.
    ''' </summary>
    Protected m_anlagen As Dictionary(Of String, SaniAnlagen)

    Private m_zinsstruktur As norlebex.KreditSpiegel.Zinsstruktur


    ''' <summary>
    ''' Never returns Nothing: a missing value, or an assigned Nothing, is replaced by a new
    ''' SaniParameter with its defaults.
    ''' </summary>
    Public Property SaniParameter() As SaniParameter
        Get
            If m_parameter Is Nothing Then m_parameter = New SaniParameter
            Return m_parameter
        End Get
        Set(ByVal value As SaniParameter)
            If value Is Nothing Then
                m_parameter = New SaniParameter
            Else
                m_parameter = value
            End If
        End Set
    End Property

    Public Property SaniAnpassungen() As SaniAnpassungen
        Get
            Return m_anpassungen
        End Get
        Set(ByVal value As SaniAnpassungen)
            m_anpassungen = value
        End Set
    End Property

    Public Sub New()
        m_anlagen = New Dictionary(Of String, SaniAnlagen)(StringComparer.InvariantCultureIgnoreCase)
    End Sub

    ''' <summary>
    ''' Serialized as repeated Anlage elements; the getter copies the dictionary values into a fresh
    ''' array, so replacing slots of that array leaves the stored entries unchanged.
    ''' </summary>
    <XmlElement("Anlage")> _
    Public Property _Anlage() As SaniAnlagen()
        Get
            Dim lst As New List(Of SaniAnlagen)
            For Each a As SaniAnlagen In m_anlagen.Values
                lst.Add(a)
            Next
            Return lst.ToArray
        End Get
        Set(ByVal value As SaniAnlagen())
            ' The setter replaces all entries; two names that differ only in case, or a Nothing
            ' name, make Dictionary.Add throw.
            m_anlagen.Clear()
            If value Is Nothing Then Return

            For Each x As SaniAnlagen In value
                m_anlagen.Add(x.name, x)
            Next
        End Set
    End Property

    <XmlIgnore()> _
    Default Public Property Anlage(ByVal key As String) As AttList
        Get
            Dim x As SaniAnlagen = Nothing
            ' An unknown key yields Nothing rather than an exception.
            If Not m_anlagen.TryGetValue(key, x) Then Return Nothing
            If x Is Nothing Then Return Nothing
            Return x.att
        End Get
        Set(ByVal value As AttList)
            ' Assigning to an existing key only swaps its list; a new key creates a SaniAnlagen
            ' entry carrying that name.
            If m_anlagen.ContainsKey(key) Then
                m_anlagen(key).att = value
            Else
                Dim x As New SaniAnlagen
                x.name = key
                x.att = value
                m_anlagen.Add(key, x)
            End If
        End Set
    End Property

    Public Property Zinsstruktur() As norlebex.KreditSpiegel.Zinsstruktur
        Get
            If m_zinsstruktur Is Nothing Then
                m_zinsstruktur = New norlebex.KreditSpiegel.Zinsstruktur
            End If
            Return m_zinsstruktur
        End Get
        Set(ByVal Value As norlebex.KreditSpiegel.Zinsstruktur)
            m_zinsstruktur = Value
        End Set
    End Property

End Class

Public Class SaniDocument


    Protected m_sanidata As SaniData

    Protected m_doc As Evdavik.Documents.IDocument
    Protected m_pl As Jahresabschluss
    Protected m_vorjahr As Jahresabschluss

    ''' <summary>
    ''' The SaniData reference is taken once here, while the other properties query the document on
    ''' every access.
    ''' </summary>
    Public Sub New(ByVal doc As Evdavik.Documents.IDocument)
        m_sanidata = doc.Get(Of SaniData)(Sani.Data)
        m_doc = doc
    End Sub

    Public ReadOnly Property data() As SaniData
        Get
            Return m_sanidata
        End Get
    End Property

    Public ReadOnly Property doc() As Evdavik.Documents.IDocument
        Get
            Return m_doc
        End Get
    End Property

    Public ReadOnly Property sp() As SaniParameter
        Get
            Return m_sanidata.SaniParameter
        End Get
    End Property

    ''' <summary>
    ''' Read from the document under Basics.DREIECK, independently of data.SaniAnpassungen.
    ''' </summary>
    Public ReadOnly Property anpassungen() As SaniAnpassungen
        Get
            Return m_doc.Get(Of SaniAnpassungen)(Basics.DREIECK)
        End Get
    End Property

    Public ReadOnly Property Sim() As Findings
        Get
            Return m_doc.Get(Of Findings)(SimResult.Findings)
        End Get
    End Property

    Public ReadOnly Property currency() As currency
        Get
            Return m_doc.Get(Allg.CURRENCYChangable)
        End Get
    End Property

    ''' <summary>
    ''' An assigned statement takes precedence; otherwise the getter returns the first plan
    ''' statement on each call, without caching it.
    ''' </summary>
    Public Property planung() As Jahresabschluss
        Get
            If m_pl Is Nothing Then
                Return m_doc.Get(Of Jahresabschluesse)(JA.PLANJAHRESABSCHLUESSE)(0)
            End If
            Return m_pl
        End Get
        Set(ByVal Value As Jahresabschluss)
            m_pl = Value
        End Set
    End Property

    Public Property vorjahr() As Jahresabschluss
        Get
            ' Follows the same pattern as planung, falling back to the letzter entry of the actual
            ' statements.
            If m_vorjahr Is Nothing Then
                Return m_doc.Get(Of Jahresabschluesse)(JA.ISTJAHRESABSCHLUESSE).letzter
            End If
            Return m_vorjahr
        End Get
        Set(ByVal Value As Jahresabschluss)
            m_vorjahr = Value
        End Set
    End Property

    Public ReadOnly Property risikoinventar() As Risikoinventar
        Get
            Return m_doc.Get(Of Risikoinventar)(Risiken.RI.Risikoinventar)
        End Get
    End Property

    Public ReadOnly Property PlanParameter() As PlanParameter
        Get
            Return m_doc.Get(Of PlanParameter)(JA.PLANPARAMETER)
        End Get
    End Property


    ''' <summary>
    ''' Capital need at a confidence level: the negated quantile of the summary at niveau, floored
    ''' at zero, so a quantile of -250 gives 250 and one of 100 gives 0; a Nothing item gives NaN.
    ''' </summary>
    Public Shared Function RAC_(ByVal niveau As Double, ByVal item As Result) As Double
        If item Is Nothing Then
            Return Double.NaN
        Else
            Return Math.Max(0, -CType(item, Global.Evdavik.DropZone.Summary).Quantilwert(niveau))
        End If
    End Function


End Class
