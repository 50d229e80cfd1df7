Imports System.Xml.Serialization

''' <summary>
''' for compatibility of the addin with the program's current version
''' </summary>
Public Class ProductCompatibility
    Public productversion As Versioninfo
    Public addinversion As Versioninfo
End Class

''' <summary>
''' the version of an addin
''' </summary>
Public Class ProductAddInResponse
    Public addinname As String
    Public addinversion As Versioninfo
    Public message As String
    Public downloadurl As String
    Public downloadsize As Long
    Public releasedate As Date
    ''' <summary>
    ''' Each entry pairs a program version with an add-in version.
    ''' </summary>
    Public compatibility() As ProductCompatibility
    Public status As Integer
End Class

''' <summary>
''' 2. Step of an online update, sent from the webserver to the clients
''' </summary>
<XmlType(Namespace:="http://www.evdavik.de/diagnostics")> _
Public Class ProductInfoResponse
    Inherits ProductInfo

    ''' <summary>
    ''' Message
    ''' </summary>
    ''' <remarks>does not contain the changelog</remarks>
    Public message As String
    ''' <summary>
    ''' The product-level download fields are separate from the per-add-in fields in addinresponse.
    ''' </summary>
    Public downloadurl As String
    Public downloadsize As Long
    Public releasedate As Date
    Public changelog As String
    ''' <summary>
    ''' This is kept separate from productversion, as a minimum runtime version the client can
    ''' check.
    ''' </summary>
    Public requiredmscorlib As Versioninfo
    ''' <summary>
    ''' information of the addins on the webserver
    ''' </summary>
    Public addinresponse As ProductAddInResponse()
End Class
