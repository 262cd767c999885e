Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text

''' <summary>
''' Class which abstracts a fixed width text file
''' allowing it to be handled as a DataTable
''' </summary>
Public Class CFixedWidthFile : Inherits CTextFile

    ''' <summary>
    ''' Widths in characters, one per column, in file order.
    ''' </summary>
    Protected m_ColumnWidths() As Int32 = Nothing

#Region "Properties"

    ''' <summary>
    ''' Setting widths rebuilds the table as Column1..ColumnN strings and drops all rows. A Nothing
    ''' or empty array leaves a table with no columns.
    ''' </summary>
    Public Property ColumnWidths() As Int32()
        Get
            Return m_ColumnWidths
        End Get
        Set(ByVal value As Int32())

            Dim oColumn As DataColumn

            m_ColumnWidths = value
            m_dtData = New DataTable

            If m_ColumnWidths Is Nothing Then Exit Property
            If m_ColumnWidths.Length = 0 Then Exit Property

            For idx As Int32 = 0 To m_ColumnWidths.Length - 1
                oColumn = New DataColumn("Column" & (idx + 1), Type.GetType("System.String"))
                m_dtData.Columns.Add(oColumn)
            Next idx

        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal _FileName As String, Optional ByVal _ColumnWidths() As Int32 = Nothing)
        MyBase.New()
        m_strFileName = _FileName
        ' Assigned through the property so the columns are built.
        ColumnWidths = _ColumnWidths
    End Sub

    Public Sub New(Optional ByVal _ColumnWidths() As Int32 = Nothing)
        MyBase.New()
        ColumnWidths = _ColumnWidths
    End Sub

    ''' <summary>
    ''' Returns Nothing when the widths are empty or the stream cannot be read.
    ''' </summary>
    Public Shared Function FromStream(fileName As String, fileContents As Stream,
        _ColumnWidths() As Int32, Optional ByVal EOL As String = vbNewLine) As CFixedWidthFile

        Dim oFixedWidthFile As New CFixedWidthFile(fileName, _ColumnWidths)

        If oFixedWidthFile.ReadContents(fileContents, EOL) = True Then
            Return oFixedWidthFile
        End If

        Return Nothing

    End Function

    Protected Function ReadContents(fileContents As Stream, EOL As String) As Boolean

        Dim boolRet As Boolean = False
        Dim oStreamReader As StreamReader = Nothing

        ' The line list is cleared before the width checks, so it is emptied even when this
        ' returns False.
        m_lstLines.Clear()

        If m_ColumnWidths Is Nothing Then Return False
        If m_ColumnWidths.Length = 0 Then Return False

        'be sure to clear all rows. We don't clear the column
        'definitions, they come from the column widths
        If (m_dtData IsNot Nothing) Then
            ' Clear removes rows but keeps the columns.
            m_dtData.Clear()
        End If

        Try

            If (fileContents IsNot Nothing) AndAlso (fileContents.CanRead = True) Then

                Dim strLine As String = String.Empty
                Dim strPrevLine As String = String.Empty

                oStreamReader = New StreamReader(fileContents, Encoding.ASCII)
                ' Reading always starts at position 0. A stream that cannot seek throws here, and
                ' this method returns False.
                oStreamReader.BaseStream.Seek(0, SeekOrigin.Begin) 'Get the whole stream

                Do While oStreamReader.Peek() > -1

                    ' The previous line is saved before the next read, so it lags by one.
                    strPrevLine = strLine
                    strLine = oStreamReader.ReadLine()

                    'skip any line that starts with a Ctrl-Z
                    If String.IsNullOrEmpty(strLine) OrElse Asc(strLine) <> 26 Then
                        ProcessLine(strLine, strPrevLine, m_dtData, m_ColumnWidths)
                    End If

                Loop

                ' Closing the reader also closes the caller's stream.
                oStreamReader.Close()
                oStreamReader.Dispose()
                oStreamReader = Nothing

                boolRet = True

            End If

        Catch exc As Exception

        Finally

            If oStreamReader IsNot Nothing Then
                oStreamReader.Close()
                oStreamReader.Dispose()
            End If

        End Try

        Return boolRet

    End Function

#End Region

#Region "Read File"

    Public Overrides Function ReadFile() As Boolean

        Return ReadFile(vbNewLine)

    End Function

    Public Overrides Function ReadFile(ByVal EOL As String) As Boolean

        Dim boolRet As Boolean = False
        Dim oFileStream As FileStream

        m_lstLines.Clear()

        If m_ColumnWidths Is Nothing Then Return False
        If (m_strFileName = Nothing) Or (m_ColumnWidths.Length = 0) Then Return False

        'be sure to clear all rows
        If (m_dtData IsNot Nothing) Then
            m_dtData.Clear()
        End If

        Try

            oFileStream = New FileStream(m_strFileName, FileMode.Open, FileAccess.Read, FileShare.Read)

            boolRet = ReadContents(oFileStream, EOL)

            oFileStream.Close()

        Catch exc As Exception
            ' Unlike the delimited reader, I/O errors reach the caller.
            Throw exc
        End Try

        Return boolRet

    End Function

    ''' <summary>
    ''' Example with widths {3,2,4}: "ABCDE" gives "ABC", "DE", "" and "ABCD" gives "ABC", "D", "".
    ''' Values are not trimmed, and characters past the total width are dropped.
    ''' </summary>
    Protected Overridable Sub ProcessLine(ByVal currentLine As String, ByVal previousLine As String, ByVal dtData As DataTable, ByVal colWidths() As Int32)

        'create a new row to belong to our data table
        Dim currentRow As DataRow = dtData.NewRow

        'populate the row with data
        'start at the beginning of the line and march forward
        Dim startPos As Int32 = 0

        For fieldPos As Int32 = 0 To colWidths.Length - 1
            If currentLine.Length <= startPos Then
                currentRow.Item("Column" & (fieldPos + 1).ToString()) = ""
            ElseIf (currentLine.Length - startPos) < colWidths(fieldPos) Then
                currentRow.Item("Column" & (fieldPos + 1).ToString()) = currentLine.Substring(startPos, currentLine.Length - startPos)
            Else
                currentRow.Item("Column" & (fieldPos + 1).ToString()) = currentLine.Substring(startPos, colWidths(fieldPos))
            End If
            startPos += colWidths(fieldPos)
        Next

        'finally, add the row to the table
        dtData.Rows.Add(currentRow)
        ' The raw line is kept alongside the row.
        m_lstLines.Add(currentLine)

    End Sub

#End Region

#Region "Add Row"

    ''' <summary>
    ''' Adds a formatted line to the fixed width file
    ''' </summary>
    ''' <param name="_FormattedLine">Well formatted string that will be imported as a new row
    ''' into our data table</param>
    ''' <returns>Returns true if the line was properly formatted and added</returns>
    ''' <remarks></remarks>
    Public Overrides Function AddRow(ByVal _FormattedLine As String) As Boolean

        Dim boolRet As Boolean = False

        If m_ColumnWidths Is Nothing Then Return False
        If (m_strFileName = Nothing) Or (m_ColumnWidths.Length = 0) Then Return False

        'append the data row to our dataTable
        Try

            ' Columns are recreated only when the table has none.
            If (m_dtData.Columns.Count = 0) Then
                For idx As Int32 = 0 To m_ColumnWidths.Length - 1
                    Dim ocol As New DataColumn("Column" & (idx + 1), Type.GetType("System.String"))
                    m_dtData.Columns.Add(ocol)
                Next idx
            End If

            Dim oDataRow As DataRow = m_dtData.NewRow
            Dim startPos As Int32 = 0
            For idx As Int32 = 0 To m_ColumnWidths.Length - 1
                If _FormattedLine.Length < startPos + m_ColumnWidths(idx) Then Return False
                oDataRow.Item("Column" & (idx + 1).ToString()) = _FormattedLine.Substring(startPos, m_ColumnWidths(idx))
                startPos += m_ColumnWidths(idx)
            Next

            'finally add to the dt
            m_dtData.Rows.Add(oDataRow)

            'also add the formatted line to our collection
            m_lstLines.Add(_FormattedLine)

            boolRet = True

        Catch exc As Exception
            Throw exc
        End Try

        Return boolRet

    End Function

#End Region

#Region "Write File"

    ''' <summary>
    ''' Will write this fixed width file out to disk
    ''' </summary>
    ''' <param name="Overwrite">If TRUE the file will overwrite any file already in this location. If False a file already in place will not be overwritten</param>
    ''' <returns>Returns the total number of rows written to the file</returns>
    ''' <remarks></remarks>
    Public Overrides Function WriteFile(ByVal Overwrite As Boolean) As Integer

        Dim ret As Integer = 0
        Dim intCol As Int32
        Dim oDataRow As DataRow
        Dim oStreamWriter As StreamWriter
        Dim strColValue As String
        Dim oFileStream As FileStream

        ' Returns 0 without touching the disk when the file name or widths are missing.
        If (m_strFileName = Nothing) Or (m_ColumnWidths Is Nothing) Then Return 0
        If (m_ColumnWidths.Length = 0) Then Return 0

        Try

            If Overwrite = True Then
                oFileStream = New FileStream(m_strFileName, FileMode.Create, FileAccess.Write, FileShare.Read)
            Else
                ' FileMode.CreateNew throws IOException when the file already exists.
                oFileStream = New FileStream(m_strFileName, FileMode.CreateNew, FileAccess.Write, FileShare.Read)
            End If


            If oFileStream.CanWrite = True Then

                oStreamWriter = New StreamWriter(oFileStream, Encoding.ASCII)

                For Each oDataRow In m_dtData.Rows

                    For intCol = 0 To (m_dtData.Columns.Count - 1)

                        If IsDBNull(oDataRow.Item(intCol)) Then
                            strColValue = ""
                        Else
                            strColValue = CType(oDataRow.Item(intCol), String)
                        End If

                        oStreamWriter.Write(strColValue)

                    Next intCol

                    'Write a carriage return
                    oStreamWriter.WriteLine()

                    ret += 1

                Next oDataRow

                oStreamWriter.Flush()
                oStreamWriter.Close()
                oFileStream.Close()

            End If

        Catch exc As Exception
            Throw exc
        End Try

        Return ret

    End Function

#End Region

End Class
