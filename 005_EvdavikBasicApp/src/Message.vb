' Evdavik.Message: used by this part, 043 and 010's old PagedFrameWindow.
' It lives here, not in the C# framework, where it would hide
' System.Windows.Forms.Message inside the Evdavik namespaces.
Namespace Global.Evdavik
    ''' <summary>Message boxes captioned with the application name (set by NavBase.Program.AppName).</summary>
    Public Module Message
        Public Property ApplicationName As String = Application.ProductName

        ''' <summary>Shows text; a key the translator knows (e.g. "FileSaveFailed") is shown translated.</summary>
        Public Sub Box(ByVal text As String)
            Dim shown As String = text
            Try
                Dim t = Central.Instance.Get(Sole.Translator)
                If t IsNot Nothing AndAlso Not String.IsNullOrEmpty(t(text)) Then shown = t(text)
            Catch ex As Exception
            End Try
            MessageBox.Show(shown, ApplicationName)
        End Sub
    End Module
End Namespace
