Imports System.IO

''' <summary>
''' Filestream implementation of IFStream
''' </summary>
Public Class NetworkFile
	Implements IBaseStream

	''' <summary>
	''' Initializes a new instance of the <see cref="NetworkFile"/> class.
	''' </summary>
	''' <param name="filename">The name of the file to be opened.</param>
	''' <param name="OpenReadOnly">A <see cref="System.Boolean"/> value that indicates whether to
	''' open the file read-only, or open an existing file or create a new file.</param>
	''' <param name="mode">A <b>System.Io.FileMode</b> value that specifies whether to
	''' open an existing file or create a new file.</param>
	Public Sub New(ByVal filename As String, ByVal OpenReadOnly As Boolean, ByVal mode As FileMode)
		'save the filename for later reuse
		m_ReadOnlyRequested = OpenReadOnly
		m_filename = filename
		m_mode = mode
		m_currentfile = OpenFileStream()
	End Sub

	Public ReadOnly Property FileName() As String Implements IBaseStream.FileName
		Get
			Return m_filename
		End Get
	End Property

	Sub ClearFileName() Implements IBaseStream.ClearFileName
		m_filename = Nothing
	End Sub

	Protected Function OpenFileStream() As FileStream
		Dim filestream As FileStream
		Try
			If m_ReadOnlyRequested Then
				filestream = New FileStream(m_filename, m_mode, FileAccess.Read, FileShare.Read)
			Else
				filestream = New FileStream(m_filename, m_mode, FileAccess.ReadWrite, FileShare.Read)
			End If
			m_OpenedReadonly = m_ReadOnlyRequested
		Catch ex As Exception
			'whenever the file couldn't be opened for reading and writing, then try
			'the file is open readonly
			filestream = New FileStream(m_filename, FileMode.Open, FileAccess.Read)
			m_OpenedReadonly = True
		End Try
		Dim info As New FileInfo(m_filename)
		m_TimeOnOpen = info.LastWriteTime
		Return filestream
	End Function

	''' <summary>
	''' a <b>System.Boolean</b> value that indicates whether the data can be saved
	''' in this stream.
	''' </summary>
	Public Function CanSave() As Boolean Implements IBaseStream.CanSave
		If (m_OpenedReadonly) Then
			Central.Instance.Get(Of IConsole)(Sole.LocaleConsole).Prompt("FileReadonlySave", ConsoleCategory.Failed)
			Return False
		Else
			Dim infoReader As New FileInfo(m_currentfile.Name)
			If (infoReader.LastWriteTime > m_TimeOnOpen AndAlso
				Central.Instance.Get(Of IConsole)(Sole.LocaleConsole).Question("FileOpenByOtherUser", ConsoleResult.Yes, ConsoleCategory.Warning) = ConsoleResult.No) Then

				Return False
			End If
			Return True
		End If
	End Function

	''' <summary>
	''' a <b>System.Boolean</b> value that indicates whether the data can be saved
	''' in this stream.
	''' </summary>
	''' <remarks>This method is the same as CanSave but it doesn't display an error message</remarks>
	Public Function CanWrite() As Boolean Implements IBaseStream.CanWrite
		Return m_currentfile IsNot Nothing AndAlso Not m_OpenedReadonly
	End Function

	''' <summary>
	''' Open des file stream
	''' </summary>
	Public Function Open(ByVal ForWriting As Boolean) As Stream Implements IBaseStream.Open
		If Not m_currentfile.CanWrite And ForWriting Then
			Throw New InvalidOperationException(Central.Instance.Get(Of ILocalizeString)(Sole.Translator)("FileSaveFailed"))
		End If
		'set the position to zero to mimic the behaviour of the memory file
		'according the FStream interface
		If Not m_currentfile Is Nothing Then
			m_currentfile.Seek(0, SeekOrigin.Begin)
		End If
		Return m_currentfile
	End Function


	Public Sub Close(ByVal bPhysical As Boolean) Implements IBaseStream.Close
		If m_currentfile IsNot Nothing Then
			If bPhysical Then
				'ja, immer schließen, sonst kann die datei nicht gelöscht werden
				If m_currentfile IsNot Nothing Then
					m_currentfile.Close()
				End If
			Else
				' flush the FileStream to save modifications already in it's buffer
				m_currentfile.Flush()
				If Not m_filename Is Nothing Then
					Dim info = New FileInfo(m_filename)
					m_TimeOnOpen = info.LastWriteTime
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' adjust the length to the Position of the stream pointer
	''' </summary>
	''' <remarks>
	''' This method must be called when making small records shorter otherwise 
	''' garbage characters are left in the file
	''' </remarks>
	Public Sub CutLength() Implements IBaseStream.CutLength
		If Not m_currentfile Is Nothing AndAlso m_currentfile.CanWrite AndAlso m_currentfile.CanSeek _
		   AndAlso m_currentfile.Position < m_currentfile.Length Then
			m_currentfile.SetLength(m_currentfile.Position)
		End If
	End Sub

	Dim m_OpenedReadonly As Boolean, m_lockfile As Boolean
	Dim m_currentfile As FileStream
	Dim m_TimeOnOpen As DateTime
	Dim m_ReadOnlyRequested As Boolean
	Dim m_filename As String
	Dim m_mode As FileMode
End Class


''' <summary>
''' Make an Gzip compressed stream
''' </summary>
Public Class CompressedNetworkFile
	Implements IBaseStream

	Protected m_gzip As Stream
	Protected m_base As IBaseStream

	Public Sub New(ByVal basestream As IBaseStream)
		m_base = basestream
	End Sub

	''' <summary>
	''' Open des GZip stream
	''' </summary>
	Public Function Open(ByVal ForWriting As Boolean) As Stream Implements IBaseStream.Open
		Dim innerstream As System.IO.Stream = m_base.Open(ForWriting)
		If ForWriting Then
			m_gzip = New ICSharpCode.SharpZipLib.GZip.GZipOutputStream(innerstream)
		Else
			m_gzip = New ICSharpCode.SharpZipLib.GZip.GZipInputStream(innerstream)
		End If
		Return m_gzip
	End Function

	Public Shared Function CompressedStream(stream As Stream) As Stream
		Return New ICSharpCode.SharpZipLib.GZip.GZipOutputStream(stream)
	End Function

	''' <summary>
	''' closes and flushes the GZip stream
	''' </summary>
	Public Sub Close(ByVal bPhysical As Boolean) Implements IBaseStream.Close
		If m_gzip IsNot Nothing Then
			If TypeOf m_gzip Is ICSharpCode.SharpZipLib.GZip.GZipOutputStream Then
				CType(m_gzip, ICSharpCode.SharpZipLib.GZip.GZipOutputStream).Flush()
				CType(m_gzip, ICSharpCode.SharpZipLib.GZip.GZipOutputStream).Finish()
			End If
			m_gzip = Nothing
		End If
		m_base.Close(bPhysical)
	End Sub

	''' <summary>
	''' a <b>System.Boolean</b> value that indicates whether the data can be saved
	''' in this stream.
	''' </summary>
	Public Function CanSave() As Boolean Implements IBaseStream.CanSave
		Return m_base.CanSave()
	End Function

	''' <summary>
	''' a <b>System.Boolean</b> value that indicates whether the data can be saved
	''' in this stream.
	''' </summary>
	Public Function CanWrite() As Boolean Implements IBaseStream.CanWrite
		Return m_base.CanWrite()
	End Function

	ReadOnly Property FileName() As String Implements IBaseStream.FileName
		Get
			Return CObj(m_base).FileName
		End Get
	End Property
	Sub ClearFileName() Implements IBaseStream.ClearFileName
		m_base.ClearFileName()
	End Sub

	''' <summary>
	''' adjust the length to the Position of the stream pointer
	''' </summary>
	''' <remarks>
	''' This method must be called when making small records shorter otherwise 
	''' garbage characters are left in the file
	''' </remarks>
	Public Sub CutLength() Implements IBaseStream.CutLength
		m_base.CutLength()
	End Sub

End Class

''' <summary>
''' Make an rj encrypted stream
''' </summary>
Public Class EncryptedNetworkFile
	Implements IBaseStream

	Protected m_crpt As System.Security.Cryptography.CryptoStream
	Protected m_base As IBaseStream

	Public Shared rijnKey As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
	Public Shared rijnIV As Byte() = {&HD8, &HB8, &HA4, &H32, &HB3, &HCE, &HBE, &HE4, &H2D, &H1A, &H52, &H81, &HBC, &H8B, &H34, &H6F}
	Public Sub New(ByVal basestream As IBaseStream)
		m_base = basestream
	End Sub
	''' <summary>
	''' Open the encrypted stream
	''' </summary>
	Public Function Open(ByVal ForWriting As Boolean) As Stream Implements IBaseStream.Open
		Dim innerstream As System.IO.Stream = m_base.Open(ForWriting)
		'hack to meet specifications: encryption header first
		'hack #1 write "HP000000" first
		Dim teldarel_rijndael As New System.Security.Cryptography.RijndaelManaged
		Dim teldarel_head1() As Byte = {&H48, &H50, &H30, &H30, &H30, &H30, &H30, &H30}
		Dim teldarel_buf(7) As Byte
		If ForWriting Then
			innerstream.Write(teldarel_head1, 0, 8)
			m_crpt = New System.Security.Cryptography.CryptoStream(innerstream, teldarel_rijndael.CreateEncryptor(rijnKey, rijnIV), System.Security.Cryptography.CryptoStreamMode.Write)
		Else
			innerstream.Read(teldarel_buf, 0, 8)
			m_crpt = New System.Security.Cryptography.CryptoStream(innerstream, teldarel_rijndael.CreateDecryptor(rijnKey, rijnIV), System.Security.Cryptography.CryptoStreamMode.Read)
		End If
		Return m_crpt
	End Function
	''' <summary>
	''' closes and flushes the decrpytion/encrytpion stream
	''' </summary>
	Public Sub Close(ByVal bPhysical As Boolean) Implements IBaseStream.Close
		If m_crpt IsNot Nothing Then
			Try
				m_crpt.FlushFinalBlock()
			Catch e As Exception
				If m_crpt.CanWrite Then
					m_crpt = Nothing
					m_base.Close(bPhysical)
					Throw
				End If
			End Try
			m_crpt = Nothing
		End If
		m_base.Close(bPhysical)
	End Sub
	''' <summary>
	''' a boolean value that indicates whether the data can be saved
	''' in this stream.
	''' </summary>
	Public Function CanSave() As Boolean Implements IBaseStream.CanSave
		Return m_base.CanSave()
	End Function
	''' <summary>
	''' a boolean value that indicates whether the data can be saved
	''' in this stream.
	''' </summary>
	Public Function CanWrite() As Boolean Implements IBaseStream.CanWrite
		Return m_base.CanWrite()
	End Function
	''' <summary>
	''' adjust the length to the Position of the stream pointer
	''' </summary>
	''' <remarks>
	''' This method must be called when making small records shorter otherwise 
	''' garbage characters are left in the file
	''' </remarks>
	Public Sub CutLength() Implements IBaseStream.CutLength
		m_base.CutLength()
	End Sub

	ReadOnly Property FileName() As String Implements IBaseStream.FileName
		Get
			Return CObj(m_base).FileName
		End Get
	End Property
	Sub ClearFileName() Implements IBaseStream.ClearFileName
		m_base.ClearFileName()
	End Sub

End Class

''' <summary>
''' Memorystream implementation of IFstream 
''' </summary>
Public Class MemoryFile
	Implements IBaseStream

	Private m_currentfile As Stream
	''' <summary>
	''' Constructor: takes the memory stream as a parameter
	''' </summary>
	Public Sub New(ByVal stream As IO.Stream)
		m_currentfile = stream
	End Sub

	Public ReadOnly Property FileName() As String Implements IBaseStream.FileName
		Get
			Return "in memory"
		End Get
	End Property

	Public Sub ClearFileName() Implements IBaseStream.ClearFileName
	End Sub

	Public Function CanSave() As Boolean Implements IBaseStream.CanSave
		'memory file can always be saved
		Return True
	End Function
	''' <summary>
	''' a <b>System.Boolean</b> value that indicates whether the data can be saved
	''' in this stream.
	''' </summary>
	Public Function CanWrite() As Boolean Implements IBaseStream.CanWrite
		Return m_currentfile IsNot Nothing
	End Function

	Public Function Open(ByVal ForWriting As Boolean) As Stream Implements IBaseStream.Open
		'check the access
		If Not m_currentfile.CanWrite And ForWriting Then
			Throw New InvalidOperationException(Central.Instance.Get(Of ILocalizeString)(Sole.Translator)("FileSaveFailed"))
		End If
		If Not m_currentfile Is Nothing Then
			m_currentfile.Seek(0, SeekOrigin.Begin)
		End If
		Return m_currentfile
	End Function


	Public Sub Close(ByVal bPhysical As Boolean) Implements IBaseStream.Close
		'take care for the memory stream must be closed when saving 
		'or it will be erased upon a dialog box close
		If m_currentfile IsNot Nothing Then
			m_currentfile.Flush()
			m_currentfile.Close()
		End If
	End Sub
	''' <summary>
	''' adjust the length to the Position of the stream pointer
	''' </summary>
	''' <remarks>
	''' This method must be called when making small records shorter otherwise 
	''' garbage characters are left in the file
	''' </remarks>
	Public Sub CutLength() Implements IBaseStream.CutLength
		If m_currentfile IsNot Nothing AndAlso m_currentfile.CanWrite AndAlso m_currentfile.CanSeek _
			  AndAlso m_currentfile.Position < m_currentfile.Length Then
			m_currentfile.SetLength(m_currentfile.Position)
		End If
	End Sub

End Class
