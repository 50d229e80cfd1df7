Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Nodes
Imports norlebex.UWert

''' <summary>Page of the DCF valuation's parameters (FormUwParameterDCF) with every cost-of-equity and cost-of-debt method; the boxes write into the document.</summary>
<Node("UWParameterDCF", "Parameter Unternehmensbewertung (DCF)")>
Public Class UWParameterDCFNode
    Inherits FormNode
    Private m_form As FormUwParameterDCF
    Public Overrides Function control() As Control
        If m_form Is Nothing Then m_form = New FormUwParameterDCF
        Return m_form
    End Function
    Public Overrides Sub ToForm()
        CType(control(), FormUwParameterDCF).SetDocument(m_document, EKKMethods.manuell Or EKKMethods.autonom Or EKKMethods.wertortientiert Or EKKMethods.beta Or EKKMethods.rating,
                                                         FKKMethods.manuell Or FKKMethods.zinsen Or FKKMethods.kosten)
    End Sub
End Class

''' <summary>Page of the stochastic multiplier's parameters (FormUWMultiplikator: exit price estimate, personal tax, multiplier).</summary>
<Node("UWMultiplikator", "Parameter Multiplikator")>
Public Class UWMultiplikatorNode
    Inherits FormNode
    Private m_form As FormUWMultiplikator
    Public Overrides Function control() As Control
        If m_form Is Nothing Then m_form = New FormUWMultiplikator
        Return m_form
    End Function
    Public Overrides Sub ToForm()
        CType(control(), FormUWMultiplikator).SetDocument(m_document)
    End Sub
End Class

''' <summary>Page of the valuation's display settings (FormUWDarstellung: risk-return profile, demand growth).</summary>
<Node("UWDarstellung", "Darstellung Unternehmenswert")>
Public Class UWDarstellungNode
    Inherits FormNode
    Private m_form As FormUWDarstellung
    Public Overrides Function control() As Control
        If m_form Is Nothing Then m_form = New FormUWDarstellung
        Return m_form
    End Function
    Public Overrides Sub ToForm()
        CType(control(), FormUWDarstellung).SetDocument(New UWDocument(m_document))
    End Sub
End Class

''' <summary>Page of the restructuring valuation's parameters (FormUWParameterSani: growth of phase 2, cost of equity and debt, planning length).</summary>
<Node("UWParameterSani", "Parameter Sanierung Bewertung")>
Public Class UWParameterSaniNode
    Inherits FormNode
    Private m_form As FormUWParameterSani
    Public Overrides Function control() As Control
        If m_form Is Nothing Then m_form = New FormUWParameterSani
        Return m_form
    End Function
    Public Overrides Sub ToForm()
        CType(control(), FormUWParameterSani).SetDocument(New UWDocument(m_document))
    End Sub
End Class
