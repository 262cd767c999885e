''' <summary>
''' Abstract base for a file whose contents are held either as raw lines or as a DataTable.
''' Subclasses fill m_strFileName, m_lstLines and m_dtData in ReadFile and AddRow, and this class
''' exposes that data through filtered views, indexed lines and counts. The parameterless ReadFile
''' and WriteFile forward to the subclass overloads with vbCrLf and False.
''' </summary>
Public MustInherit Class CTextFile
    Protected m_strFileName As String

    Protected m_dtData As DataTable

    Protected m_lstLines As New List(Of String)

    Public MustOverride Function ReadFile(ByVal EOL As String) As Boolean

    ''' <summary>
    ''' Each call builds a fresh DataView over the shared table, so a filter from an earlier call
    ''' never carries over. The expression uses DataColumn expression syntax, e.g. "Age &gt; 30".
    ''' </summary>
    Default Public ReadOnly Property Query(ByVal _FilterExp As String) As DataView
        Get
            Dim dv As New DataView(m_dtData)
            dv.RowFilter = _FilterExp

            Return dv
        End Get
    End Property

    ReadOnly Property Line(index As Integer) As String
        Get
            If index < 0 OrElse index >= m_lstLines.Count Then
                Throw New ArgumentOutOfRangeException("The specified index is out of the valid range of values to retrieve a Line from the TextFile.")
            End If

            Return m_lstLines(index)
        End Get
    End Property


    ''' <summary>
    ''' Once a table exists, its row count is used instead of the line list, so the two counts can
    ''' differ.
    ''' </summary>
    ReadOnly Property LineCount As Integer
        Get
            If Not m_dtData Is Nothing Then
                LineCount = m_dtData.Rows.Count
            Else
                LineCount = m_lstLines.Count
            End If
        End Get
    End Property

    ReadOnly Property Rows As DataRowCollection
        Get
            If m_dtData Is Nothing Then
                Return Nothing
            Else
                Return m_dtData.Rows
            End If
        End Get
    End Property


    ReadOnly Property Columns As DataColumnCollection
        Get
            If m_dtData Is Nothing Then
                Return Nothing
            Else
                Return m_dtData.Columns
            End If
        End Get
    End Property

    ReadOnly Property FileName As String
        Get
            FileName = m_strFileName
        End Get
    End Property

    ''' <summary>
    ''' Returns a detached copy that callers can change without touching the loaded data, or Nothing
    ''' before any table exists.
    ''' </summary>
    Public Function CopyTable() As DataTable
        If m_dtData Is Nothing Then
            Return Nothing
        Else
            Return m_dtData.Copy
        End If
    End Function

    ''' <summary>
    ''' Disposes the table and swaps in a new empty list, so LineCount is zero afterwards.
    ''' </summary>
    Public Overridable Sub Clear()
        If Not m_dtData Is Nothing Then
            m_dtData.Dispose()
        End If
        m_dtData = Nothing
        m_lstLines = New List(Of String)
    End Sub

    Public Overridable Function ReadFile() As Boolean
        ReadFile = ReadFile(vbCrLf)
    End Function

    Public MustOverride Function AddRow(ByVal _Line As String) As Boolean

    Public MustOverride Function WriteFile(ByVal Overwrite As Boolean) As Integer

    Public Overridable Function WriteFile() As Integer
        WriteFile = WriteFile(False)
    End Function

    ''' <summary>
    ''' Copies the file on disk under its stored name, so rows held only in memory are not part of
    ''' the copy.
    ''' </summary>
    Sub DiskCopy(ByVal _DestPath As String)

        FileCopy(m_strFileName, _DestPath)

    End Sub

    ''' <summary>
    ''' Protected so that only subclasses can create instances.
    ''' </summary>
    Protected Sub New()

    End Sub

End Class
