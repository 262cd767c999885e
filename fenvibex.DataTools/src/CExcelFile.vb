' Loads one worksheet of an Excel workbook into a DataTable through OLE DB. XLSToDataTable records
' the file and sheet name, builds a connection string from the file extension, opens the
' connection, finds the first listed worksheet when no sheet is given, then fills a new table with
' schema and rows. Afterwards, DataTable and SheetName expose the results, and SheetName holds the
' chosen sheet even when it came from the lookup. The adapter and connection are disposed in
' Finally, and errors go back to the caller.
Imports System.Data.OleDb

Public Class CExcelFile

    Private m_sFileName As String
    Private m_oDt As DataTable
    Private m_sSheetName As String = Nothing

    Public Sub New()

    End Sub

    Public Property FileName() As String
        Get
            Return m_sFileName
        End Get
        Set(ByVal value As String)
            m_sFileName = value
        End Set
    End Property

    Public ReadOnly Property DataTable() As DataTable
        Get
            Return m_oDt
        End Get
    End Property

    Public ReadOnly Property SheetName() As String
        Get
            Return m_sSheetName
        End Get
    End Property

    Public Overloads Sub XLSToDataTable(_FileName As String, Optional sheetName As String = Nothing)

        Dim strConnString As String

        Dim oConn As OleDbConnection = Nothing
        Dim oDA As OleDbDataAdapter = Nothing

        Try
            ' Both fields are set before anything can fail, so after an exception FileName and
            ' SheetName hold the new values while DataTable still holds the previous table or
            ' Nothing.
            m_sFileName = _FileName
            m_sSheetName = sheetName

            ' The extension is compared case-insensitively; newer-format workbooks use the ACE provider.
            ' HDR=YES takes column names from the first row; IMEX=1 reads mixed-type columns as
            ' text.
            Dim sExt As String = System.IO.Path.GetExtension(_FileName).ToLowerInvariant()
            If sExt = ".xlsx" OrElse sExt = ".xlsm" OrElse sExt = ".xlsb" Then
                ' For example, ".xlsb" fails both tests and gets "Excel 12.0"; any other
                ' extension, including ".xls" or none, takes the Jet branch below.
                Dim sXlType As String = If(sExt = ".xlsx", "Excel 12.0 Xml", If(sExt = ".xlsm", "Excel 12.0 Macro", "Excel 12.0"))
                strConnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & _FileName & """;Extended Properties=""" & sXlType & ";HDR=YES;IMEX=1"";"
            Else
                strConnString = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=""" & _FileName & """;Extended Properties=""Excel 8.0;HDR=YES;IMEX=1"";"
            End If

            oConn = New OleDbConnection(strConnString)
            oConn.Open()

            Dim oCmd As OleDbCommand = Nothing

            If String.IsNullOrEmpty(m_sSheetName) Then
                ' Without a sheet name, the first worksheet the provider lists is used (named
                ' ranges are skipped); index 2 is TABLE_NAME.
                Dim schemaTable As DataTable = oConn.GetSchema("Tables")

                ' get the name of the first worksheet
                For Each oRow As DataRow In schemaTable.Rows
                    Dim sTable As String = oRow(2).ToString
                    ' The second test accepts sheet names the provider returns in quotes.
                    If sTable.EndsWith("$") OrElse sTable.EndsWith("$'") Then
                        m_sSheetName = sTable
                        Exit For
                    End If
                Next
            End If

            ' If no listed table ends in "$", nothing is read and m_oDt stays unchanged, with no
            ' error raised.
            If String.IsNullOrEmpty(m_sSheetName) = False Then
                ' a worksheet name can never contain a closing bracket
                If m_sSheetName.Contains("]") Then
                    Throw New ArgumentException("Invalid sheet name.", "sheetName")
                End If
                ' The brackets let spaces and the trailing "$" through the SQL; the check above
                ' stops the name from closing the bracket early.
                oCmd = New OleDbCommand("SELECT * FROM [" & m_sSheetName & "]", oConn)
                oDA = New OleDbDataAdapter
                oDA.SelectCommand = oCmd
                m_oDt = New DataTable()
                ' FillSchema sets up columns from the source before Fill loads the rows.
                oDA.FillSchema(m_oDt, SchemaType.Source)
                oDA.Fill(m_oDt)
            End If

            oConn.Close()

        Catch exc As Exception
            Throw exc
        Finally
            ' This cleanup runs on both success and error; closing an already closed connection
            ' does nothing.
            If oDA IsNot Nothing Then
                oDA.Dispose()
                oDA = Nothing
            End If
            If oConn IsNot Nothing Then
                oConn.Close()
                oConn.Dispose()
                oConn = Nothing
            End If
        End Try

    End Sub


End Class
