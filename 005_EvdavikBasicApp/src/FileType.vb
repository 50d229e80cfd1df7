' Abstract base for file types. It stores a display name, an extension that starts with a dot and
' a read-only flag, exposes them through IFileType and leaves CreateStream to subclasses.
Imports Evdavik.BaseData

Public MustInherit Class FileType
	Implements IFileType

	Protected m_Extension As String
	Protected m_TypeName As String
	Protected m_bReadonly As Boolean

	Public MustOverride Function CreateStream(filename As String, OpenReadOnly As Boolean, mode As IO.FileMode) As IBaseStream

	Public Sub New(ByVal sTypeName As String, ByVal sExtension As String, ByVal bReadonly As Boolean)
		' A missing leading dot is added, so "txt" becomes ".txt" and ".txt" stays unchanged; an
		' extension of Nothing is kept as Nothing.
		If sExtension IsNot Nothing AndAlso sExtension.IndexOf("."c) <> 0 Then
			sExtension = "."c + sExtension
		End If
		m_TypeName = sTypeName
		m_Extension = sExtension
		m_bReadonly = bReadonly
	End Sub

	Public ReadOnly Property FilterString() As String
		Get
			' Builds a file-dialog filter entry; for example, name "Text" with ".txt" gives "Text
			' (*.txt)|*.txt".
			Return String.Format("{0} (*{1})|*{1}", m_TypeName, m_Extension)
		End Get
	End Property

	Public ReadOnly Property Extension() As String Implements IFileType.Extension
		Get
			Return m_Extension
		End Get
	End Property

	Public ReadOnly Property IsReadOnly() As Boolean Implements IFileType.IsReadOnly
		Get
			Return m_bReadonly
		End Get
	End Property

	Public ReadOnly Property TypeName() As String Implements IFileType.TypeName
		Get
			Return m_TypeName
		End Get
	End Property

End Class
