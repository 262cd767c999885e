Imports System.Xml
Imports System.Text.RegularExpressions

''' <summary>
''' Wraps an XmlDocument. Row-adding and writing are not supported and throw
''' NotImplementedException.
''' </summary>
Public Class CXmlFile
    Inherits CTextFile

    Private m_doc As XmlDocument = Nothing

    ''' <summary>
    ''' Root is Nothing until ReadFile or FromString has loaded a document.
    ''' </summary>
    ReadOnly Property Root As XmlNode
        Get
            If Not m_doc Is Nothing Then
                Root = m_doc.DocumentElement
            Else
                Root = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creates a new CXmlFile object using the specified file as a data source.
    ''' </summary>
    ''' <param name="_FileName">The path to the XML file to open.</param>
    ''' <remarks></remarks>
    Public Sub New(_FileName As String)
        m_strFileName = _FileName
    End Sub

    ''' <summary>
    ''' Creates a new CXmlFile instance from the specified string content.
    ''' </summary>
    ''' <param name="xmlContent">The XML document content to parse.</param>
    ''' <returns>A CXmlFile object.</returns>
    ''' <remarks>The file name parameter will default to string.Empty.</remarks>
    Public Shared Function FromString(xmlContent As String) As CXmlFile
        ' Content is parsed immediately, so malformed XML throws from LoadXml and no instance is
        ' returned.
        Dim file As New CXmlFile
        file.Document = New XmlDocument
        ' With no resolver, external DTDs and entities are not fetched during parsing.
        file.Document.XmlResolver = Nothing
        file.Document.LoadXml(xmlContent)
        Return file
    End Function

    Public Sub New()
        m_strFileName = String.Empty
    End Sub

    Protected Property Document As XmlDocument
        Get
            Return m_doc
        End Get
        Set(value As XmlDocument)
            m_doc = value
        End Set
    End Property

    Public Overrides Function AddRow(ByVal _Line As String) As Boolean
        '
        ' Not really valid for an XML file... 
        '
        Throw New NotImplementedException("AddRow() not valid for CXmlFile.")
    End Function

    ''' <summary>
    ''' Returns True only after a complete load. Parse or IO errors propagate once the reader has
    ''' been closed.
    ''' </summary>
    Public Overrides Function ReadFile(ByVal EOL As String) As Boolean
        Dim oReader As XmlTextReader = Nothing
        ReadFile = False
        Try
            oReader = New XmlTextReader(FileName)
            ' Same as FromString: external resources are not resolved.
            oReader.XmlResolver = Nothing
            m_doc = New XmlDocument
            m_doc.Load(oReader)
            ReadFile = True
        Finally
            If Not oReader Is Nothing Then
                oReader.Close()
            End If
        End Try
    End Function

    Public Overrides Function WriteFile(ByVal Overwrite As Boolean) As Integer
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Only direct children are examined, and matching is case-insensitive. Unless the pattern
    ''' starts with "^", "^.*" is prepended, so it matches names ending with the pattern. For
    ''' example, "Item" becomes "^.*Item$", which matches "Item" and "LineItem" but not "Items".
    ''' </summary>
    Public Shared Function GetChildNodesByName(ByVal root As XmlNode, nameRegExPattern As String) As List(Of XmlNode)
        Dim nodes As New List(Of XmlNode), _
        regExPattern As String = IIf(nameRegExPattern.StartsWith("^"), "", "^.*") & nameRegExPattern & IIf(nameRegExPattern.EndsWith("$"), "", "$")
        For Each node As XmlNode In root.ChildNodes
            If Regex.IsMatch(node.Name, regExPattern, RegexOptions.IgnoreCase) Then
                nodes.Add(node)
            End If
        Next
        Return nodes
    End Function

    Public Shared Function GetNodeByName(ByVal root As XmlNode, nameRegExPattern As String) As XmlNode
        Dim nodes As List(Of XmlNode) = GetChildNodesByName(root, nameRegExPattern)
        ' Returns Nothing both when no child matches and when several do.
        If nodes.Count = 1 Then
            Return nodes(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks for a direct child with a matching attribute, or a matching grandchild element. Names
    ''' follow the same suffix rule as GetChildNodesByName, while the value comparison is exact and
    ''' case-sensitive.
    ''' </summary>
    Public Shared Function GetNodeWithAttribute(ByVal root As XmlNode, attributeName As String, attributeValue As String) As XmlNode
        GetNodeWithAttribute = Nothing
        Dim sNameRegExPattern As String = IIf(attributeName.StartsWith("^"), "", "^.*") & attributeName & IIf(attributeName.EndsWith("$"), "", "$")
        For Each chNode As XmlNode In root.ChildNodes
            If chNode.Attributes Is Nothing Then Continue For
            '
            ' Check the child node's attributes first.
            '
            For Each attr As XmlAttribute In chNode.Attributes
                If Regex.IsMatch(attr.Name, sNameRegExPattern, RegexOptions.IgnoreCase) AndAlso attr.Value = attributeValue Then
                    ' A repeat match resets the result to Nothing and leaves the current loop.
                    If GetNodeWithAttribute IsNot Nothing Then
                        GetNodeWithAttribute = Nothing
                        Exit For
                    End If
                    GetNodeWithAttribute = chNode
                End If
            Next
            '
            ' Check the child node's child (element) nodes
            '
            For Each element As XmlElement In chNode.ChildNodes.OfType(Of XmlElement)()
                If Regex.IsMatch(element.Name, sNameRegExPattern, RegexOptions.IgnoreCase) AndAlso element.InnerText = attributeValue Then
                    If GetNodeWithAttribute IsNot Nothing Then
                        ' 
                        ' found another match! 
                        '
                        GetNodeWithAttribute = Nothing
                        Exit For
                    End If
                    GetNodeWithAttribute = element
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Attributes are checked before child elements, and the first match wins. Returns an empty
    ''' string when node is Nothing or nothing matches.
    ''' </summary>
    Public Shared Function GetValue(ByVal node As XmlNode, attributeNameRegEx As String) As String
        GetValue = String.Empty
        ' Okay, so VB calls this an element not an attribute
        If node Is Nothing Then Return GetValue
        Dim sNameRegExPattern As String = IIf(attributeNameRegEx.StartsWith("^"), "", "^.*") & attributeNameRegEx & IIf(attributeNameRegEx.EndsWith("$"), "", "$")
        '
        ' The first attribute takes precedence
        '
        For Each attr As XmlAttribute In node.Attributes
            If Regex.IsMatch(attr.Name, sNameRegExPattern, RegexOptions.IgnoreCase) Then
                GetValue = attr.Value
                Exit For
            End If
        Next
        '
        '  Okay, look for elements. Note: <lolwut>text</lolwut> is an element and it has a child node of type Char or Text. The option in flex is a "value" because that's where
        ' the text of the node goes. 
        '
        If String.IsNullOrEmpty(GetValue) Then
            ' An attribute with an empty value counts as not found, so the element search still
            ' runs.
            For Each element As XmlElement In node.ChildNodes.OfType(Of XmlElement)()
                '
                ' Is it in fact an element with one child node?
                '
                If Regex.IsMatch(element.Name, sNameRegExPattern, RegexOptions.IgnoreCase) AndAlso element.ChildNodes.Count = 1 Then
                    GetValue = element.FirstChild.InnerText
                    Exit For
                End If
            Next
        End If
    End Function

End Class
