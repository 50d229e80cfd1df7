''' <summary>
''' Stores version data
''' </summary>
Public Class Versioninfo
    Implements IComparable

    Public major As Integer
    Public minor As Integer
    Public build As Integer
    Public revision As Integer

    Sub New(ByVal version As String)
        If String.IsNullOrEmpty(version) = False Then
            Dim a() As String = version.Split(New Char() {"."c})

            If a.Length >= 1 = True Then major = CInt(a(0))
            If a.Length >= 2 = True Then minor = CInt(a(1))
            If a.Length >= 3 = True Then build = CInt(a(2))
            If a.Length >= 4 = True Then revision = CInt(a(3))
        End If
    End Sub

    ''' <summary>
    ''' System.Version reports -1 for build and revision when they were not set, and those values
    ''' are copied unchanged.
    ''' </summary>
    Sub New(ByVal version As System.Version)
        Me.major = version.Major
        Me.minor = version.Minor
        Me.build = version.Build
        Me.revision = version.Revision
    End Sub

    Sub New(ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer, ByVal revision As Integer)
        Me.major = major
        Me.minor = minor
        Me.build = build
        Me.revision = revision
    End Sub

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to build the request and response types.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Formats with major.minor.build.revision
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}.{1}.{2}.{3}", Me.major, Me.minor, Me.build, Me.revision)
    End Function

    ''' <summary>
    ''' compares
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If Me.major <> DirectCast(obj, Evdavik.InternetUpdate.Versioninfo).major Then Return Me.major - DirectCast(obj, Evdavik.InternetUpdate.Versioninfo).major
        If Me.minor <> DirectCast(obj, Evdavik.InternetUpdate.Versioninfo).minor Then Return Me.minor - DirectCast(obj, Evdavik.InternetUpdate.Versioninfo).minor
        If Me.build <> DirectCast(obj, Evdavik.InternetUpdate.Versioninfo).build Then Return Me.build - DirectCast(obj, Evdavik.InternetUpdate.Versioninfo).build
        Return Me.revision - DirectCast(obj, Evdavik.InternetUpdate.Versioninfo).revision
    End Function

    ''' <summary>
    ''' compares
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Two instances are equal when all four fields match, because equality reuses CompareTo.
        If Not TypeOf obj Is Evdavik.InternetUpdate.Versioninfo Then Return False
        Return Me.CompareTo(obj) = 0
    End Function
End Class
