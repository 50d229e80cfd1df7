Imports System.Xml.Serialization

' The checklist model shared by the checklists 009 (NORLEBEX.CLIBUA), 020 (TELDAREL.CUR) and
' 024 (NORLEBEX.CLIMMO): the catalogue (CUR -> DocumentCategory -> RatingDocument / Risk) and
' the answers kept in the document (ChecklisteUnterlagenRating -> Antwort).

''' <summary>
''' Checklist catalogue: the categories with their documents (document checklists) or risk
''' questions (rating checklists, answers 1..7).
''' </summary>
Public Class CUR
    Public categories As New List(Of DocumentCategory)

    ''' <summary>Mean of all answered risk questions; NaN when none is answered.</summary>
    Public Function Score(ByVal rating As ChecklisteUnterlagenRating) As Double
        Return Mean(categories.SelectMany(Function(c) c.risks).Select(Function(r) r.Score(rating)))
    End Function

    Friend Shared Function Mean(ByVal scores As IEnumerable(Of Double)) As Double
        Dim answered = scores.Where(Function(s) Not Double.IsNaN(s)).ToList()
        If answered.Count = 0 Then Return Double.NaN
        Return answered.Average()
    End Function
End Class

Public Class DocumentCategory
    <XmlAttribute()> Public name As String
    Public documents As New List(Of RatingDocument)
    Public risks As New List(Of Risk)

    Public ReadOnly Property title() As String
        Get
            Return name
        End Get
    End Property

    ''' <summary>Mean of the answered risk questions of this category; NaN when none is answered.</summary>
    Public Function Score(ByVal rating As ChecklisteUnterlagenRating) As Double
        Return CUR.Mean(risks.Select(Function(r) r.Score(rating)))
    End Function
End Class

Public Class RatingDocument
    <XmlAttribute()> Public id As String
    <XmlAttribute()> Public name As String
    ''' <summary>Important documents go to report REPCLIBUA1, the others to REPCLIBUA2.</summary>
    <XmlAttribute()> Public wichtig As Boolean
End Class

''' <summary>A risk question, answered on the scale 1 (extrem riskant) .. 7 (extrem vielversprechend).</summary>
Public Class Risk
    Inherits RatingDocument

    ''' <summary>The answer; NaN while unanswered (0).</summary>
    Public Function Score(ByVal rating As ChecklisteUnterlagenRating) As Double
        Dim a As Integer = rating(id).answer
        If a < 1 Then Return Double.NaN
        Return a
    End Function
End Class

''' <summary>
''' One answer. Document checklists: 0 keine Antwort, 1 vorhanden, 2 teilweise vorhanden,
''' 3 nicht vorhanden; risk questions: 0 unanswered, 1..7.
''' </summary>
Public Class Antwort
    <XmlAttribute()> Public id As String
    <XmlAttribute()> Public answer As Integer
End Class

''' <summary>The answers of one checklist, stored in the document.</summary>
Public Class ChecklisteUnterlagenRating
    Public answers As New List(Of Antwort)

    ''' <summary>The answer for a document/question id; an unanswered id gets a new answer 0.</summary>
    Default Public ReadOnly Property Item(ByVal id As String) As Antwort
        Get
            Dim a As Antwort = answers.Find(Function(x) x.id = id)
            If a Is Nothing Then
                a = New Antwort() With {.id = id}
                answers.Add(a)
            End If
            Return a
        End Get
    End Property

    ''' <summary>Ids of the documents answered as present (1).</summary>
    Public ReadOnly Property ids() As IEnumerable(Of String)
        Get
            Return answers.Where(Function(a) a.answer = 1).Select(Function(a) a.id)
        End Get
    End Property
End Class
