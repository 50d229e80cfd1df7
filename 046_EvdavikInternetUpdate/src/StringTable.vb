' Looks up localized strings by name from resources embedded in the executing assembly, ignoring
' key case. A missing key shows a message box and returns an empty string instead of Nothing.
Imports System.Resources
Imports System.Windows.Forms

Friend Class StringTable
    Protected m_rm As ResourceManager

    Sub New()
        m_rm = New ResourceManager("Evdavik.InternetUpdate.InternetUpdate", System.Reflection.Assembly.GetExecutingAssembly)
        m_rm.IgnoreCase = True
    End Sub

    Default Public ReadOnly Property item(ByVal name As String) As String
        Get
            Dim str As String = m_rm.GetString(name)
            If str Is Nothing Then
                MessageBox.Show(String.Format("Resource {0} not found", name))
                Return String.Empty
            Else
                ' Resource texts hold a literal backslash-n, which becomes a real Windows line
                ' break here.
                Return str.Replace("\n", vbCrLf)
            End If
        End Get
    End Property

    Public Shared Function Load() As StringTable
        Return New StringTable
    End Function
End Class
