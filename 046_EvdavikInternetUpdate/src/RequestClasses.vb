Imports System.Xml.Serialization

''' <summary>
''' product and version
''' </summary>
Public Class ProductInfo
    Public productid As String
    Public productversion As Versioninfo
End Class

''' <summary>
''' live version information of an addin (such as modules or languagepacks)
''' </summary>
Public Class ProductAddIn
    Public addinname As String
    Public productversion As Versioninfo
End Class

''' <summary>
''' license information
''' </summary>
Public Class License
    ''' <summary>
    ''' XmlSerializer writes a byte array as base64 text.
    ''' </summary>
    Public license() As Byte
    Public user As String
    Public company As String
End Class

''' <summary>
''' 1. Step of an online update, sent by clients to the configurated webserver
''' </summary>
<XmlType(Namespace:="http://www.evdavik.de/diagnostics")> _
Public Class ProductInfoQuery
    Inherits ProductInfo
    ''' <summary>
    ''' Fields serialize under the XmlType namespace, and fields inherited from ProductInfo are
    ''' included.
    ''' </summary>
    Public language As String

    ''' <summary>
    ''' This string sits beside productlicense, and both are sent.
    ''' </summary>
    Public license As String
    Public productlicense As License

    ''' <summary>
    ''' for enterprise-licensing
    ''' </summary>
    Public level As Integer

    ''' <summary>
    ''' addins like modules or languagepacks
    ''' </summary>
    Public addins() As ProductAddIn
    ''' <summary>
    ''' This is separate from productversion, so the config can be versioned on its own.
    ''' </summary>
    Public configversion As Versioninfo ' the version of the config
End Class
