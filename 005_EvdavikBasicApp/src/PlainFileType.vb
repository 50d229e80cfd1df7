' Concrete file type whose streams are NetworkFile instances opened with the given name, read-only
' flag and mode; the compressed and encrypted types wrap these streams.
Imports System.IO

Public Class PlainFileType
    Inherits FileType

    Public Sub New(sTypeName As String, sExtension As String, bReadonly As Boolean)
        MyBase.New(sTypeName, sExtension, bReadonly)
    End Sub

    Public Overrides Function CreateStream(filename As String, OpenReadOnly As Boolean, mode As FileMode) As IBaseStream
        Return New NetworkFile(filename, OpenReadOnly, mode)
    End Function
End Class
