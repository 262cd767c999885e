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
