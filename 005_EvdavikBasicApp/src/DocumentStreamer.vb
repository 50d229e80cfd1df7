' Base IDocumentStreamer that treats every document as an XMLBasedDocument: new documents come
' from CreateDocument, reading loads XML from the stream into a fresh one, and writing saves it as
' indented XML. Overriding CreateDocument changes the document both new and read produce.
Option Explicit On
Option Strict On

Public MustInherit Class DocumentStreamer
    Implements IDocumentStreamer
    Public Overridable Sub DoFileWrite(ByVal document As Object, ByVal str As System.IO.Stream, ByVal filename As String) Implements IDocumentStreamer.DoFileWrite
        Dim _doc As Evdavik.Documents.XMLBasedDocument = CType(document, Evdavik.Documents.XMLBasedDocument)
        ' A document without XML gets one with a single root element before SaveData runs.
        If _doc.XmlDocument Is Nothing Then
            _doc.XmlDocument = New Xml.XmlDocument
            _doc.XmlDocument.AppendChild(_doc.XmlDocument.CreateElement("Unternehmen"))
        End If
        _doc.SaveData()
        Dim xm As New Xml.XmlTextWriter(str, Nothing)
        xm.Formatting = Xml.Formatting.Indented
        _doc.XmlDocument.Save(xm)
    End Sub

    Protected Overridable Function CreateDocument() As Evdavik.Documents.IDocument
        Return New Evdavik.Documents.XMLBasedDocument(BaseData.Documents.Template)
    End Function

    Public Overridable Function DoFileNew() As Object Implements IDocumentStreamer.DoFileNew
        Return CreateDocument()
    End Function

    Public Overridable Function DoFileRead(ByVal str As System.IO.Stream, ByVal crn As IBaseStream) As Object Implements IDocumentStreamer.DoFileRead
        Dim doc As Evdavik.Documents.IDocument = CreateDocument()
        ' Relies on CreateDocument returning an XMLBasedDocument whose XmlDocument is not Nothing.
        CType(doc, Evdavik.Documents.XMLBasedDocument).XmlDocument.Load(str)
        Return doc
    End Function
End Class
