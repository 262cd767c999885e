Imports System.Text
Imports System.Xml.Linq

Public Module XmlExtensions
    Public Function ToStringWithDeclaration(doc As XDocument) As String

        If doc Is Nothing Then
            Throw New ArgumentNullException("doc")
        End If

        Dim sb As New StringBuilder

        ' Saving through a writer keeps the XML declaration, which XDocument.ToString leaves out.
        Using utf8Writer = New Utf8StringWriter(sb)
            doc.Save(utf8Writer)
        End Using

        Return sb.ToString

    End Function


End Module

''' <summary>
''' A StringWriter that reports UTF-8 as its encoding, so that a saved XML declaration says utf-8.
''' </summary>
Public Class Utf8StringWriter
    Inherits System.IO.StringWriter

    Public Sub New(ByVal sb As StringBuilder)
        MyBase.New(sb)
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return Encoding.UTF8
        End Get
    End Property
End Class
