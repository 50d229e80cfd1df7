Imports Evdavik
Imports Evdavik.Infrastructure.Attributes

''' <summary>The CLImmo catalogue: the shared checklist model (009) under its own XML root element.</summary>
Public Class CLImmoCUR
    Inherits CUR
End Class

Public Class katalog
    ''' <summary>Looked up from the catalog on every access (key NORLEBEX.CLIMMO).</summary>
    Public Shared ReadOnly Property CUR() As CUR
        Get
            Return Central.Instance.[Get](Of IReadOnlyCatalog)(Sole.Catalog).[Get](Of CLImmoCUR)("NORLEBEX.CLIMMO")
        End Get
    End Property
End Class

''' <summary>
''' Registers the document member NORLEBEX.CLIMMO (the answers) and the catalogue NORLEBEX.CLIMMO
''' (plain XML with root element CLImmoCUR, shipped as Config/NORLEBEX.CLIMMO.xml).
''' </summary>
<ConfigFile("NORLEBEX.CLIMMO", "Checkliste Immobilienrisiken", GetType(CLImmoCUR))>
<Extension("CLImmo", "Checkliste Immobilienrisiken")>
Public Class CLImmoExtension
    Inherits Evdavik.Documents.Extension

    Public Sub New()
        AddSpecification(New MemberSpecification(Of ChecklisteUnterlagenRating)("NORLEBEX.CLIMMO"))
    End Sub
End Class

''' <summary>
''' The real-estate checklist page (node type "CLImmo"): 009's checklist node with the CLImmo
''' catalogue, answering into the document member NORLEBEX.CLIMMO.
''' </summary>
<Node("CLImmo", "Checkliste Immobilienrisiken")>
Public Class CLImmoNode
    Inherits CLibuaNode

    Public Sub New()
        MyBase.New(katalog.CUR)
        member = "NORLEBEX.CLIMMO"
    End Sub
End Class
