' Licence data of the user (FormStart; 079 stores it as setting "Setup"). Declared nowhere in the
' sources, written from its callers. The licence number is checked by the Something that the
' application hands to FormStart (field s); without one no number is accepted.
Public Class Setupoptions
    Public Property UserName As String
    Public Property CompanyName As String
    Public Property ProductID1 As Byte()

    ''' <summary>
    ''' The licence number (hex digits; blanks and dashes ignored) becomes ProductID1 only when s
    ''' accepts it for this user and company.
    ''' </summary>
    Public Function SetID(ByVal lic As String, ByVal s As Something) As Boolean
        Dim hex As String = New String((If(lic, "")).Where(Function(c) c <> " "c AndAlso c <> "-"c).ToArray())
        If s Is Nothing OrElse hex.Length = 0 OrElse hex.Length Mod 2 <> 0 Then Return False
        Dim id(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To id.Length - 1
            If Not Byte.TryParse(hex.Substring(2 * i, 2), Globalization.NumberStyles.HexNumber, Nothing, id(i)) Then Return False
        Next
        If Not s.Accepts(id, UserName, CompanyName) Then Return False
        ProductID1 = id
        Return True
    End Function
End Class

''' <summary>The licence check FormStart uses (its field s); the application supplies it.</summary>
Public MustInherit Class Something
    Public MustOverride Function Accepts(ByVal id As Byte(), ByVal user As String, ByVal company As String) As Boolean
End Class
