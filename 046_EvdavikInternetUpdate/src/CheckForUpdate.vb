' Checks a web service for a newer version of the running product and, if one is offered and
' accepted, hands installation to an external helper. Run builds the query from the application's
' own version and input language. It calls one of two SOAP operations, chosen by a product-id
' prefix, and restores the cursor even if the call throws. A response with a version opens
' FormVersion; otherwise the server's message is shown. On acceptance StartInstall launches
' webupdate.exe and the application exits.
Imports System.Net
Imports System.IO

''' <summary>
''' Klasse zum Internet-Check auf neue Versionen
''' </summary>
Public Class CheckForUpdate
Protected Shared m_discard As CanDiscard

Public Delegate Function CanDiscard() As Boolean

Public Delegate Sub restart()

Public Delegate Sub RegisterAddins(ByVal filenames() As String)
Public Shared Sub Run(ByVal main As Form, ByVal productid As String)
main.Cursor = Cursors.WaitCursor
Dim p As New ProductInfoQuery
p.productid = productid
' The running application's version is sent so the server can compare it with the newest one.
p.productversion = New Versioninfo(Application.ProductVersion)
p.language = Application.CurrentInputLanguage.Culture.EnglishName
' No discard callback is passed, so this overload installs without first asking whether open work
' may be dropped.
Run(main, p, Nothing)
End Sub

Public Shared Sub Run(ByVal main As Form, ByVal product As ProductInfoQuery, ByVal candiscard As CanDiscard)
main.Cursor = Cursors.WaitCursor

Dim pr As ProductInfoResponse
Dim csu As CheckForUpdateService
Try
  csu = New CheckForUpdateService
  ' Replaces the proxy set in the service constructor with the system default web proxy.
  csu.Proxy = WebRequest.DefaultWebProxy
  ' The prefix test ignores case, so "aaa..." ids also go to CheckAAA.
  If product.productid.ToUpper.StartsWith("AAA") Then
    pr = csu.CheckAAA(product)
  Else
    pr = csu.Check(product)
  End If
Finally
  ' Runs on success or failure; an exception from the call still propagates to the caller after
  ' the cursor is reset.
  main.Cursor = Cursors.Default
End Try


' A version in the response means an update is offered; without one only the message is shown.
If pr.productversion IsNot Nothing Then
  Dim x As New FormVersion(pr)
  If x.ShowDialog = DialogResult.OK Then
    ' When a callback is given, it must return True before anything is installed.
    If candiscard Is Nothing OrElse candiscard() Then
      ' The application exits only if the helper process actually started.
      If StartInstall(x.FileName) Then Application.Exit()
    End If
  End If
  x.Dispose()
Else
  MessageBox.Show(pr.message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
End If
End Sub

Private Shared Function StartInstall(ByVal msifile As String) As Boolean
Dim webu As FileInfo = New FileInfo(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "webupdate.exe"))
' The helper must sit beside the executable; without it this throws instead of returning False.
If Not webu.Exists Then Throw New InvalidOperationException("Internet Update Software nicht installiert")
Dim p As New Process
p.EnableRaisingEvents = False
p.StartInfo.FileName = webu.FullName
' The helper gets the quoted installer path, the quoted path of this executable and this process's
' id.
p.StartInfo.Arguments = String.Format("""{0}"" ""{1}"" {2}", msifile, Process.GetCurrentProcess.MainModule.FileName, Process.GetCurrentProcess.Id)
p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
Return p.Start
End Function
End Class

<System.Web.Services.WebServiceBindingAttribute(Name:="CheckForUpdateServiceSoap", [Namespace]:="http://www.updates.example/Diagnostics"), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class CheckForUpdateService
Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

''' <summary>
''' An app setting "CheckForUpdateUrl" overrides the built-in address; it is read once, when the
''' class is first used.
''' </summary>
Public Shared SURL As String = If(System.Configuration.ConfigurationManager.AppSettings("CheckForUpdateUrl"), "http://www.updates.example/CheckForUpdate/Check.asmx")

Public Sub New()
  MyBase.New()
  Me.Url = SURL
  Me.Proxy = System.Net.GlobalProxySelection.Select
End Sub

<System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.updates.example/Diagnostics/Check", RequestNamespace:="http://www.updates.example/Diagnostics", ResponseNamespace:="http://www.updates.example/Diagnostics", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
Public Function Check(ByVal product As ProductInfoQuery) As ProductInfoResponse
  ' Invoke returns the response parts as an array; element 0 is the operation's result.
  Dim results() As Object = Me.Invoke("Check", New Object() {product})
  Return CType(results(0), ProductInfoResponse)
End Function

''' <summary>
''' Begin/End pair for calling Check without blocking; EndCheck must get the IAsyncResult that
''' BeginCheck returned.
''' </summary>
Public Function BeginCheck(ByVal product As ProductInfoQuery, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
  Return Me.BeginInvoke("Check", New Object() {product}, callback, asyncState)
End Function

Public Function EndCheck(ByVal asyncResult As System.IAsyncResult) As ProductInfoResponse
  Dim results() As Object = Me.EndInvoke(asyncResult)
  Return CType(results(0), ProductInfoResponse)
End Function

<System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.updates.example/Diagnostics/CheckAAA", RequestNamespace:="http://www.updates.example/Diagnostics", ResponseNamespace:="http://www.updates.example/Diagnostics", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
Public Function CheckAAA(ByVal product As ProductInfoQuery) As ProductInfoResponse
  Dim results() As Object = Me.Invoke("CheckAAA", New Object() {product})
  Return CType(results(0), ProductInfoResponse)
End Function

Public Function BeginCheckAAA(ByVal product As ProductInfoQuery, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
  Return Me.BeginInvoke("CheckAAA", New Object() {product}, callback, asyncState)
End Function

Public Function EndCheckAAA(ByVal asyncResult As System.IAsyncResult) As ProductInfoResponse
  Dim results() As Object = Me.EndInvoke(asyncResult)
  Return CType(results(0), ProductInfoResponse)
End Function
End Class
