' Exposes the catalog entry stored under the key "NORLEBEX.CLIBUA" as a typed CUR object.
Imports Evdavik
Imports Evdavik.Infrastructure
Imports Evdavik.BaseData

Public Class katalog
    Public Shared ReadOnly Property CUR() As CUR
        Get
            Return Central.Instance.[Get](Of IReadOnlyCatalog)(Sole.Catalog).[Get](Of CUR)("NORLEBEX.CLIBUA")
        End Get
    End Property

End Class
