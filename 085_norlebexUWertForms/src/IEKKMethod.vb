' Declares a contract for boxes that take UnternehmenswertParameter data and raise EKKChanged,
' plus two flag enums.
Option Strict On
Namespace Global.norlebex.UWert
Public Interface IEKKBox
    Event EKKChanged()

    Sub SetData(uw As UnternehmenswertParameter)
End Interface

''' <summary>
''' Powers of two, so several methods can be combined with Or.
''' </summary>
<Flags()> Public Enum EKKMethods
    manuell = 1
    wertortientiert = 2
    autonom = 4
    beta = 8
    rating = 16
End Enum

<Flags()> Public Enum FKKMethods
    manuell = 1
    zinsen = 2
    kosten = 4
End Enum
End Namespace
