Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Class which abstracts a delimited text file
''' allowing it to be handled as a DataTable
''' </summary>
Public Class CDelimitedFile : Inherits CTextFile

    ''' <summary>
    ''' ProcessLine treats each character of this string as its own separator, while GetRow treats
    ''' the whole string as one separator.
    ''' </summary>
    Private m_strDelimiter As String

#Region "Properties"

    Public Property Delimiter() As String
        Get
            Return m_strDelimiter
        End Get
        Set(value As String)
            m_strDelimiter = value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' No file name is set here, so ReadFile returns False until m_strFileName is assigned.
    ''' </summary>
    Protected Sub New(Optional ByVal _Delimiter As String = ",")
        MyBase.New()
        m_strDelimiter = _Delimiter
        m_dtData = New DataTable
    End Sub

    Public Sub New(ByVal _FileName As String, Optional ByVal _Delimiter As String = ",")
        MyBase.New()
        m_strDelimiter = _Delimiter
        m_strFileName = _FileName
        m_dtData = New DataTable
    End Sub

    ''' <summary>
    ''' Returns Nothing when the contents are empty, the delimiter is empty or parsing throws.
    ''' </summary>
    Public Shared Function FromString(fileName As String, fileContents As String,
        Optional ByVal _Delimiter As String = ",", Optional ByVal EOL As String = vbNewLine) As CDelimitedFile

        Dim oDelimitedFile As New CDelimitedFile(fileName, _Delimiter)

        If oDelimitedFile.ReadContents(fileContents, EOL) = True Then
            Return oDelimitedFile
        End If

        Return Nothing

    End Function

#End Region

#Region "Read File"

    ''' <summary>
    ''' Uses vbNewLine and discards any existing table and lines.
    ''' </summary>
    Public Overrides Function ReadFile() As Boolean

        Return ReadFile(vbNewLine, False)

    End Function

    Public Overrides Function ReadFile(ByVal EOL As String) As Boolean

        Return ReadFile(EOL, False)

    End Function

    ''' <summary>
    ''' Reads the file specified in the FileName property into the DataTable
    ''' </summary>
    ''' <returns>Returns true if the file was successfully read</returns>
    ''' <remarks>If keepExistingDataTable is set to false, any existing DataTable and lines
    ''' will be deleted. Set it to true if you want to add the new data to the existing structure
    ''' </remarks>
    Public Overloads Function ReadFile(ByVal EOL As String, keepExistingDataTable As Boolean) As Boolean

        Dim oFileStream As FileStream = Nothing
        Dim oStreamReader As StreamReader = Nothing
        Dim boolRet As Boolean = False

        ' The line list is cleared before the checks below, so it is emptied even when this call
        ' returns False.
        If keepExistingDataTable = False Then
            m_lstLines.Clear()
        End If

        If (m_strFileName = Nothing) Or (m_strDelimiter = Nothing) Then
            Return False
        End If

        'clear out the existing table
        If keepExistingDataTable = False Then
            ' A fresh table stops column definitions from a previous file carrying over.
            m_dtData = New DataTable
        End If

        Try
            ' The share flags let other processes keep writing, renaming or deleting the file
            ' while it is read.
            oFileStream = New FileStream(m_strFileName, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Write Or FileShare.Delete)
            If oFileStream.CanRead = True Then

                ' ASCII decoding turns any byte above 127 into "?".
                oStreamReader = New StreamReader(oFileStream, Encoding.ASCII)
                oStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)

                Dim strContents As String = oStreamReader.ReadToEnd

                oStreamReader.Close()
                oStreamReader.Dispose()
                oStreamReader = Nothing

                ' The whole text is already in memory, so parsing runs after the reader is closed.
                boolRet = ReadContents(strContents, EOL)

            End If
            oFileStream.Close()
            oFileStream.Dispose()
            oFileStream = Nothing

        Catch exc As Exception

        Finally
            If oStreamReader IsNot Nothing Then
                oStreamReader.Close()
                oStreamReader.Dispose()
            End If

            If oFileStream IsNot Nothing Then
                oFileStream.Close()
                oFileStream.Dispose()
            End If
        End Try

        Return boolRet

    End Function

    Protected Function ReadContents(fileContents As String, EOL As String) As Boolean
        Dim boolRet As Boolean = False

        If String.IsNullOrEmpty(m_strDelimiter) Then
            Return False
        End If

        Try
            If String.IsNullOrEmpty(fileContents) = False Then

                ' The whole EOL string separates the lines; a final EOL only ends the last line.
                If fileContents.EndsWith(EOL) Then fileContents = fileContents.Substring(0, fileContents.Length - EOL.Length)
                Dim strFileLines As String() = fileContents.Split(New String() {EOL}, StringSplitOptions.None)

                ' Loop through strFileLines
                Dim strPreviousLine As String = String.Empty
                ' Every piece becomes a row; an empty piece holds DBNull in Column1.
                For Each strCurrentLine As String In strFileLines
                    ' previousLine is passed for overriding classes; this class does not read it.
                    ProcessLine(strCurrentLine, strPreviousLine)
                    strPreviousLine = strCurrentLine
                Next strCurrentLine

                boolRet = True

            End If

        Catch ex As Exception

        End Try

        Return boolRet

    End Function

    ''' <summary>
    ''' Columns are named Column1..ColumnN and grow to fit the widest line seen; shorter lines leave
    ''' their trailing columns DBNull.
    ''' </summary>
    Protected Overridable Sub ProcessLine(ByVal currentLine As String, ByVal previousLine As String)
        'Put the string into the array
        'Split delimited data into array of strings. 
        Dim strFileCols As String() = currentLine.Split(m_strDelimiter.ToCharArray())

        Dim drRow As DataRow
        For i As Integer = 1 To strFileCols.Length
            If Not m_dtData.Columns.Contains("Column" & i) Then
                m_dtData.Columns.Add("Column" & i, Type.GetType("System.String"))
            End If
        Next

        drRow = m_dtData.NewRow()
        For j As Integer = 0 To strFileCols.Length - 1
            Dim strColumn As String = "Column" & (j + 1).ToString()
            ' Empty fields stay DBNull; other fields are trimmed, so " a " is stored as "a".
            If strFileCols(j) <> Nothing AndAlso strFileCols(j).Length > 0 Then
                drRow(strColumn) = strFileCols(j).Trim()
            End If
        Next

        'finally, add the row to the table
        m_dtData.Rows.Add(drRow)
        ' The raw, untrimmed line is kept alongside the row.
        m_lstLines.Add(currentLine)
    End Sub

#End Region

#Region "Add Row"

    ''' <summary>
    ''' Copies by column name. Source columns we lack are added with the source type, and rows
    ''' already in the table get DBNull for them. Our columns absent from the source stay DBNull.
    ''' Any exception returns False.
    ''' </summary>
    Public Overloads Function AddRow(ByVal dr As DataRow) As Boolean

        Dim boolRet As Boolean = False

        'append the data row to our dataTable
        Try
            'loop through columns in datarow (source)
            'add them if they do not exist in our datatable (destination)
            For Each dc As DataColumn In dr.Table.Columns
                If Not m_dtData.Columns.Contains(dc.ColumnName) Then
                    m_dtData.Columns.Add(dc.ColumnName, dc.DataType)
                End If
            Next

            Dim drNew As DataRow = m_dtData.NewRow()
            For Each dc As DataColumn In dr.Table.Columns
                drNew(dc.ColumnName) = dr.Item(dc.ColumnName)
            Next dc

            'finally add to the dt
            m_dtData.Rows.Add(drNew)

            'also add the delimited line to our collection
            m_lstLines.Add(String.Join(m_strDelimiter, dr.ItemArray))

            boolRet = True

        Catch exc As Exception

        End Try

        Return boolRet

    End Function

    ''' <summary>
    ''' Any exception, including a type mismatch against existing columns, returns False without
    ''' changing the table.
    ''' </summary>
    Public Overrides Function AddRow(ByVal _DelimitedLine As String) As Boolean

        Dim boolRet As Boolean = False

        Try
            Dim newRow As DataRow = GetRow(_DelimitedLine)
            'hazzah, we can finally do it
            m_dtData.Rows.Add(newRow)
            m_lstLines.Add(_DelimitedLine)
            boolRet = True
        Catch exc As Exception

        End Try

        Return boolRet

    End Function

    ''' <summary>
    ''' DataRowCollection.InsertAt appends when pos is past the last row and throws on a negative
    ''' pos, which returns False here.
    ''' </summary>
    Public Function InsertRow(ByVal pos As Integer, ByVal delimitedLine As String) As Boolean

        Dim boolRet As Boolean = False

        Try
            Dim newRow As DataRow = GetRow(delimitedLine)
            'hazzah, we can finally do it
            m_dtData.Rows.InsertAt(newRow, pos)
            m_lstLines.Insert(Math.Min(pos, m_lstLines.Count), delimitedLine)
            boolRet = True
        Catch exc As Exception

        End Try

        Return boolRet

    End Function

    ''' <summary>
    ''' The row is only created, not added; callers add or insert it. Values are stored untrimmed
    ''' and empty fields become "" rather than DBNull, unlike ProcessLine.
    ''' </summary>
    Protected Function GetRow(ByVal _DelimitedLine As String) As DataRow

        Dim drRow As DataRow = Nothing

        'split apart the delimited line into a string array
        Dim fields() As String = Split(_DelimitedLine, m_strDelimiter, , vbTextCompare)

        'make sure we have all the right columns in our dt
        If m_dtData.Columns.Count <= fields.GetUpperBound(0) Then
            ' Example: with two columns and the line "a,b,c,d" the upper bound is 3, so 3 + 1 - 2
            ' = 2 columns are added as Column3 and Column4.
            For i As Integer = 1 To fields.GetUpperBound(0) + 1 - m_dtData.Columns.Count
                Dim dc As New DataColumn("Column" & (m_dtData.Columns.Count + 1), Type.GetType("System.String"))
                m_dtData.Columns.Add(dc)
            Next
        End If

        'create a new row to belong to our data table
        drRow = m_dtData.NewRow

        'populate the row with data
        For i As Integer = 0 To fields.GetUpperBound(0)
            drRow.Item(i) = fields(i)
        Next

        Return drRow

    End Function

#End Region

#Region "Write File"

    Public Overrides Function WriteFile() As Integer
        ' Without overwrite, FileMode.CreateNew throws IOException when the file already exists.
        Return WriteFile(False, False)
    End Function

    Public Overrides Function WriteFile(ByVal Overwrite As Boolean) As Integer
        Return WriteFile(Overwrite, False)
    End Function

    Public Overloads Function WriteFile(ByVal Overwrite As Boolean, qualifyStrings As Boolean) As Integer

        Return WriteFile(Overwrite, Nothing, qualifyStrings)

    End Function

    ''' <summary>
    ''' Will write this delimited file out to disk
    ''' </summary>
    ''' <param name="Overwrite">If TRUE the file will overwrite any file already in this location. If False a file already in place will not be overwritten</param>
    ''' <returns>Returns the total number of rows written to the file</returns>
    ''' <remarks></remarks>
    Public Overloads Overridable Function WriteFile(ByVal Overwrite As Boolean, ByVal matchColumnName As Regex, Optional ByVal qualifyStrings As Boolean = False) As Integer

        ' Writes to the path in the FileName property.
        Return WriteFile(New FileInfo(FileName), Overwrite, matchColumnName, qualifyStrings)

    End Function

    Public Overloads Overridable Function WriteFile(outputFile As FileInfo, ByVal Overwrite As Boolean, ByVal matchColumnName As Regex, Optional ByVal qualifyStrings As Boolean = False) As Integer

        Dim ret As Integer = 0
        Dim oStreamWriter As StreamWriter = Nothing
        Dim oFileStream As FileStream = Nothing

        ' FileName is required even when outputFile names another path.
        If String.IsNullOrEmpty(FileName) OrElse String.IsNullOrEmpty(Delimiter) Then
            Return 0
        End If

        Try
            If Overwrite = True Then
                ' FileMode.Create truncates an existing file.
                oFileStream = outputFile.Open(FileMode.Create, FileAccess.Write, FileShare.Read)
            Else
                oFileStream = outputFile.Open(FileMode.CreateNew, FileAccess.Write, FileShare.Read)
            End If

            If oFileStream.CanWrite = True Then

                oStreamWriter = New StreamWriter(oFileStream, Encoding.ASCII)
                ret = WriteFile(oStreamWriter, matchColumnName, qualifyStrings)

            End If

        Catch exc As Exception
            ' Write failures reach the caller, whereas the read methods return False.
            Throw exc
        Finally
            ' Flush before Close so buffered text reaches the file; this runs on failure too, so a
            ' partly written file can remain.
            If oStreamWriter IsNot Nothing Then
                oStreamWriter.Flush()
                oStreamWriter.Close()
                oStreamWriter.Dispose()
            End If
            If oFileStream IsNot Nothing Then
                oFileStream.Close()
                oFileStream.Dispose()
            End If
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' No header row is written. A Nothing regex selects every column. Returns the number of rows
    ''' written.
    ''' </summary>
    Public Overloads Overridable Function WriteFile(sw As StreamWriter, ByVal matchColumnName As Regex, ByVal qualifyStrings As Boolean) As Integer

        Dim rowValues(1) As Object
        Dim colValue As String
        Dim row As Integer = 0

        If sw Is Nothing Then
            Return 0
        End If

        For Each oDataRow As DataRow In m_dtData.Rows

            If rowValues IsNot Nothing Then
                Array.Clear(rowValues, 0, rowValues.GetUpperBound(0))
            End If
            rowValues = oDataRow.ItemArray
            Dim wroteColumn As Boolean = False

            For col As Integer = 0 To rowValues.GetUpperBound(0)
                If matchColumnName Is Nothing OrElse matchColumnName.IsMatch(m_dtData.Columns(col).ColumnName) Then

                    If IsDBNull(rowValues(col)) Then

                        colValue = ""

                    Else

                        colValue = CType(rowValues(col), String)

                    End If

                    ' Only non-blank values in String columns are quoted, and embedded quotes are
                    ' doubled: He said "hi" becomes "He said ""hi""". Whitespace-only values are
                    ' written bare.
                    If qualifyStrings AndAlso m_dtData.Columns(col).DataType Is GetType(String) AndAlso Not String.IsNullOrWhiteSpace(colValue) Then
                        colValue = """" & colValue.Replace("""", """""") & """"
                    End If

                    ' The delimiter precedes every written column except the first one written.
                    If wroteColumn Then
                        sw.Write(m_strDelimiter)
                    End If

                    sw.Write(colValue)
                    wroteColumn = True
                End If
            Next col

            ' The line ends with the writer's NewLine, not with any EOL used for reading.
            sw.WriteLine()
            row += 1

        Next

        Return row

    End Function

#End Region

End Class
