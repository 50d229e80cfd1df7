' File types that layer extra stream wrappers over the NetworkFile produced by PlainFileType. Each
' CreateStream first gets the stream from its base class and then wraps it. Because
' CompressedEncryptedFileType inherits EncryptedFileType, its result is a CompressedNetworkFile
' around an EncryptedNetworkFile around the plain NetworkFile.
Imports System.IO

Public Class CompressedFileType
	Inherits PlainFileType
	Public Sub New(ByVal sTypeName As String, ByVal sExtension As String, ByVal bReadonly As Boolean)
		MyBase.New(sTypeName, sExtension, bReadonly)
	End Sub
    Public Overrides Function CreateStream(filename As String, OpenReadOnly As Boolean, mode As FileMode) As IBaseStream
        Return New CompressedNetworkFile(MyBase.CreateStream(filename, OpenReadOnly, mode))
    End Function
End Class

Public Class EncryptedFileType
	Inherits PlainFileType
	Public Sub New(ByVal sTypeName As String, ByVal sExtension As String, ByVal bReadonly As Boolean)
		MyBase.New(sTypeName, sExtension, bReadonly)
	End Sub
    Public Overrides Function CreateStream(filename As String, OpenReadOnly As Boolean, mode As FileMode) As IBaseStream
        Return New EncryptedNetworkFile(MyBase.CreateStream(filename, OpenReadOnly, mode))
    End Function
End Class

Public Class CompressedEncryptedFileType
	Inherits EncryptedFileType
	Public Sub New(ByVal sTypeName As String, ByVal sExtension As String, ByVal bReadonly As Boolean)
		MyBase.New(sTypeName, sExtension, bReadonly)
	End Sub
    ''' <summary>
    ''' The compression wrapper becomes the outermost layer, so callers talk to it and it talks to
    ''' the encrypted stream.
    ''' </summary>
    Public Overrides Function CreateStream(filename As String, OpenReadOnly As Boolean, mode As FileMode) As IBaseStream
        Return New CompressedNetworkFile(MyBase.CreateStream(filename, OpenReadOnly, mode))
    End Function
End Class
