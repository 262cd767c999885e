' Two ADO.NET data clients, one over ODBC and one over Oracle, fill a shared base contract: they
' run SQL text as scalars, row counts, readers or filled DataTables, read schema metadata, and
' build SQL fragments and parameters. BeginTransaction stores a transaction and its own open
' connection in m_Transaction and m_TransactionConn. While TransactionIsOpen reports true, every
' execute and adapter method binds its command to that pair. Otherwise each call opens a private
' connection from ConnectionString and closes it before returning. Readers, GetConnection and the
' parameterless Oracle NewCommand are the exceptions: they hand an open connection to the caller,
' who must close it.
Imports System.Data.Odbc
Imports Oracle.ManagedDataAccess.Client

<Serializable()> _
Partial Public Class CODBCDataClient
    Inherits CDataClientBase

#Region "New"
    ''' <summary>
    ''' Only the DSN, user name and password are stored here; ConnectionString, which every method
    ''' below uses to open connections, is built from them outside this class.
    ''' </summary>
    Sub New(ByVal _DSN As String, ByVal _UID As String, ByVal _PWD As String)
        DSN = _DSN
        Username = _UID
        Password = _PWD
    End Sub
#End Region

#Region "Transactions"
    ''' <summary>
    ''' Unspecified makes the overload below call the provider's parameterless BeginTransaction, so
    ''' the driver's default isolation level applies.
    ''' </summary>
    Public Overloads Overrides Sub BeginTransaction()
        BeginTransaction(IsolationLevel.Unspecified)
    End Sub

    ''' <summary>
    ''' Opens a dedicated connection that stays open after this method returns and becomes the
    ''' connection for all later calls until the transaction fields are cleared.
    ''' </summary>
    Public Overrides Sub BeginTransaction(ByVal iso As System.Data.IsolationLevel)
        ' Either stored field means a transaction is already in progress, so a nested call is
        ' refused rather than overwriting and orphaning the open connection.
        If Not IsNothing(m_Transaction) Then
            Throw New DataClientTransactionException("Could not BeginTransaction because the Transaction object is already set.")
        End If
        If Not IsNothing(m_TransactionConn) Then
            Throw New DataClientTransactionException("Could not BeginTransaction because the Transaction connection object is already set.")
        End If

        Dim oConn As OdbcConnection = Nothing
        Try
            oConn = New OdbcConnection(Me.ConnectionString)
            oConn.Open()
            If iso = IsolationLevel.Unspecified Then
                m_Transaction = oConn.BeginTransaction
            Else
                m_Transaction = oConn.BeginTransaction(iso)
            End If
            ' The connection is stored only after the transaction has started, so a failed start
            ' never leaves m_TransactionConn set.
            m_TransactionConn = oConn
        Catch ex As Exception
            ' Closing here keeps a connection that opened but could not start a transaction from
            ' leaking; the original error stays reachable as the inner exception.
            If Not oConn Is Nothing Then oConn.Close()
            Throw New DataClientTransactionException("Could not BeginTransaction; " & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "IDataClient Members"

    ''' <summary>
    ''' The result is a quoted literal in the culture-independent ISO format; with stripTime True
    ''' the time is written as midnight.
    ''' </summary>
    Public Overrides Function FormatDate(ByVal dt As Date, Optional ByVal stripTime As Boolean = False) As String
        Dim str As String
        If stripTime Then
            str = "'" & dt.Date.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"
        Else
            str = "'" & dt.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"
        End If
        Return str
    End Function

    ''' <summary>
    ''' Wraps the caller's text in single quotes exactly as given; no date parsing or reformatting
    ''' takes place.
    ''' </summary>
    Public Overrides Function FormatDate(ByVal dt As String) As String

        Return "'" & dt.ToString & "'"
    End Function

    ''' <summary>
    ''' Produces SQL text such as IsNull(Qty, 0) for the arguments Qty and 0; both arguments are
    ''' pasted in verbatim, so they must already be valid SQL expressions.
    ''' </summary>
    Public Overrides Function IsNullCheck(ByVal fieldName As String, ByVal ReplacementValue As String) As String

        Return "IsNull(" & fieldName & ", " & ReplacementValue & ")"
    End Function

    ''' <summary>
    ''' The DbType is converted to the ODBC provider's own type by GetOdbcDbType before the
    ''' parameter is built; size and source column pass straight through.
    ''' </summary>
    Public Overrides Function NewParameter(ByVal name As String, ByVal datatype As System.Data.DbType, ByVal size As Integer, ByVal srcol As String) As System.Data.IDbDataParameter
        Return New OdbcParameter(name, GetOdbcDbType(datatype), size, srcol)
    End Function


    ''' <summary>
    ''' Returns a command with empty text bound to the given connection; the caller sets CommandText
    ''' and owns the connection.
    ''' </summary>
    Public Overrides Function NewCommand(ByVal conn As System.Data.IDbConnection) As System.Data.IDbCommand
        Return New OdbcCommand("", conn)
    End Function


    ''' <summary>
    ''' Builds its adapter with DataAdapter below, so inside a transaction the query runs on the
    ''' transaction connection and sees uncommitted changes.
    ''' </summary>
    Public Overrides Function FillTable(ByVal _Sql As String) As System.Data.DataTable
        Dim da As OdbcDataAdapter = Me.DataAdapter(_Sql)
        Dim dt As New DataTable
        da.Fill(dt)
        ' Disposing the adapter does not affect the returned table, which holds its own copy of
        ' the rows.
        da.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Only the generated SQL text of the builder object is used.
    ''' </summary>
    Public Overrides Function FillTable(ByVal _oSql As CBuildSQL) As DataTable
        '.  get data based on sql text
        Return FillTable(_oSql.SQL)
    End Function


    ''' <summary>
    ''' The returned adapter's select command is either bound to the open transaction or to a
    ''' connection that is already closed again.
    ''' </summary>
    Public Overrides Function DataAdapter(ByVal _sqlCommandText As String) As IDbDataAdapter
        Dim da As OdbcDataAdapter = Nothing
        Dim oConn As OdbcConnection
        Try
            If TransactionIsOpen() Then
                ' Passing the transaction along is required because a command on a connection with
                ' an open transaction must be enlisted in it to execute.
                Dim oCmd As New OdbcCommand(_sqlCommandText, Me.TransactionConnection, Me.Transaction)
                da = New OdbcDataAdapter(oCmd)
            Else
                ' Opening and closing here makes a bad connection string or unreachable source
                ' fail inside this method; Fill later reopens the closed connection itself and
                ' closes it when done.
                oConn = New OdbcConnection(Me.ConnectionString)
                oConn.Open()
                da = New OdbcDataAdapter(_sqlCommandText, oConn)
                oConn.Close()
            End If
        Catch rEx As Exception
            Throw rEx
        Finally
            oConn = Nothing
        End Try
        Return da
    End Function

    ''' <summary>
    ''' The caller receives an open connection and is responsible for closing it; the transaction
    ''' connection is never returned here.
    ''' </summary>
    Public Overrides Function GetConnection() As System.Data.IDbConnection
        Dim oConn As New OdbcConnection(ConnectionString)
        Try
            oConn.Open()
        Catch ex As Exception
            Throw ex
        End Try
        Return oConn
    End Function

    ''' <summary>
    ''' The parameterless form returns the Tables collection, not the provider's list of metadata
    ''' collections.
    ''' </summary>
    Public Overrides Function GetSchema() As DataTable
        Return GetSchema("Tables")
    End Function

    ''' <summary>
    ''' Always uses a fresh connection, even while a transaction is open, so schema reads take no
    ''' part in the transaction.
    ''' </summary>
    Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
        Dim oConn As New OdbcConnection(ConnectionString)
        Dim dt As New DataTable
        Try
            oConn.Open()
            dt = oConn.GetSchema(collectionName)
            oConn.Close()
        Catch ex As Exception
            Throw ex
        Finally
            ' Close is repeated in Finally so the connection is also released when GetSchema
            ' throws; closing an already closed connection does nothing.
            oConn.Close()
            oConn = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' restrictionValues filters the collection positionally, following the restriction order the
    ''' provider defines for that collection.
    ''' </summary>
    Public Overrides Function GetSchema(ByVal collectionName As String, ByVal restrictionValues() As String) As DataTable
        Dim oConn As New OdbcConnection(ConnectionString)
        Dim dt As New DataTable
        Try
            oConn.Open()
            dt = oConn.GetSchema(collectionName, restrictionValues)
            oConn.Close()
        Catch ex As Exception
            Throw ex
        Finally
            oConn.Close()
            oConn = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows; the
    ''' private connection, if any, is closed on both success and failure.
    ''' </summary>
    Public Overrides Function ExecuteScalar(ByVal _sSQL As String) As Object
        Dim myResults As Object
        Dim oConn As OdbcConnection = Nothing
        Dim oCommand As New OdbcCommand(_sSQL)
        oCommand.CommandType = CommandType.Text
        oCommand.CommandTimeout = Me.CommandTimeout
        ' TryCast yields Nothing if the stored objects are not ODBC types, and execution would
        ' then fail for lack of a connection.
        If TransactionIsOpen() Then
            oCommand.Transaction = TryCast(Me.Transaction, OdbcTransaction)
            oCommand.Connection = TryCast(Me.TransactionConnection, OdbcConnection)
        Else
            oConn = New OdbcConnection(Me.ConnectionString)
            oConn.Open()
            oCommand.Connection = oConn
        End If
        Try
            myResults = oCommand.ExecuteScalar()
        Catch
            ' Only the private connection is closed on error; the transaction connection stays
            ' open for the caller to roll back.
            If Not oConn Is Nothing Then oConn.Close()
            Throw
        End Try
        oCommand = Nothing
        If Not oConn Is Nothing Then
            oConn.Close()
            oConn = Nothing
        End If
        Return myResults
    End Function

    ''' <summary>
    ''' Text-type wrapper; execution, timeout and transaction handling all happen in the command
    ''' overload.
    ''' </summary>
    Public Overrides Function ExecuteNonQuery(ByVal _sSQL As String) As Integer
        Dim _oCommand As New OdbcCommand(_sSQL)
        _oCommand.CommandType = CommandType.Text
        Return ExecuteNonQuery(_oCommand)
    End Function

    ''' <summary>
    ''' Returns the provider's affected-row count, 0 when the command is Nothing; the caller's
    ''' command gets its Connection, Transaction and CommandTimeout overwritten.
    ''' </summary>
    Public Overrides Function ExecuteNonQuery(ByVal _oCommand As System.Data.IDbCommand) As Integer
        Dim oConn As OdbcConnection = Nothing
        Dim iCount As Integer = 0
        If Not _oCommand Is Nothing Then
            _oCommand.CommandTimeout = Me.CommandTimeout
            Try
                If TransactionIsOpen() Then
                    _oCommand.Transaction = Me.Transaction
                    _oCommand.Connection = Me.TransactionConnection
                Else
                    oConn = New OdbcConnection(Me.ConnectionString)
                    oConn.Open()
                    _oCommand.Connection = oConn
                End If
                ' The count comes from the provider; statements other than insert, update or
                ' delete typically report -1.
                iCount = _oCommand.ExecuteNonQuery()
                If Not oConn Is Nothing Then oConn.Close()
            Catch ex As Exception
                Throw ex
            Finally
                _oCommand = Nothing
                ' Covers the error path; on success the connection was already closed above and
                ' this second Close has no effect.
                If Not oConn Is Nothing Then oConn.Close()
                oConn = Nothing
            End Try
        End If
        Return iCount
    End Function


    ''' <summary>
    ''' The command type lets stored procedure names be passed as well as plain SQL text.
    ''' </summary>
    Public Overrides Function ExecuteReader(ByVal _sSQL As String, ByVal _nCommandType As System.Data.CommandType) As System.Data.IDataReader
        Dim _oCommand As New OdbcCommand(_sSQL)
        _oCommand.CommandType = _nCommandType
        Return ExecuteReader(_oCommand)
    End Function


    Public Overrides Function ExecuteReader(ByVal _sSQL As String) As System.Data.IDataReader
        Return Me.ExecuteReader(_sSQL, CommandType.Text)
    End Function
    ''' <summary>
    ''' Returns Nothing when no command is given; the caller must close the returned reader.
    ''' </summary>
    Public Overrides Function ExecuteReader(ByVal _oCommand As System.Data.IDbCommand) As System.Data.IDataReader
        Dim _oReader As OdbcDataReader = Nothing
        Dim _oConnect As OdbcConnection = Nothing
        If Not _oCommand Is Nothing Then
            _oCommand.CommandTimeout = Me.CommandTimeout
            Try
                If TransactionIsOpen() Then
                    _oCommand.Transaction = Me.Transaction
                    _oCommand.Connection = Me.TransactionConnection
                    _oReader = _oCommand.ExecuteReader
                Else
                    _oConnect = New OdbcConnection(Me.ConnectionString)
                    _oConnect.Open()
                    _oCommand.Connection = _oConnect
                    ' CloseConnection ties the private connection's lifetime to the reader, so
                    ' closing the reader closes the connection; in the transaction branch the
                    ' shared connection stays open.
                    _oReader = _oCommand.ExecuteReader(CommandBehavior.CloseConnection)
                End If
            Catch ex As Exception
                ' Only reached when execution fails before a reader exists, so the connection
                ' would otherwise be left open.
                If Not _oConnect Is Nothing Then _oConnect.Close()
                Throw ex
            End Try
        End If
        Return _oReader
    End Function
#End Region

End Class

#If ORACLE Then ' COracleDataClient needs ODP.NET for .NET Framework, which no registry here serves; build with ORACLE defined where it is installed.
''' <summary>
''' Mirrors the ODBC client over the Oracle managed provider and adds Oracle-specific overloads for
''' commands, adapters and parameterised non-queries.
''' </summary>
<Serializable()> _
Public Class COracleDataClient
    Inherits CDataClientBase

#Region "New"
    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal _sConnectionString As String)
        MyBase.New(_sConnectionString)
    End Sub

    ''' <summary>
    ''' Stores the data source and credentials; the base class turns them into ConnectionString.
    ''' </summary>
    Sub New(ByVal _sDatasource As String, ByVal _sUsername As String, ByVal _sPassword As String)
        DataSource = _sDatasource
        Username = _sUsername
        Password = _sPassword
    End Sub

#End Region

#Region "Transactions"
    ''' <summary>
    ''' Initializes a transaction for this IDataClient object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub BeginTransaction()
        BeginTransaction(IsolationLevel.Unspecified)
    End Sub

    ''' <summary>
    ''' Same guard and ownership rules as the ODBC version: the opened connection stays open and is
    ''' shared by all later calls while the transaction lasts.
    ''' </summary>
    Public Overrides Sub BeginTransaction(ByVal iso As System.Data.IsolationLevel)
        If Not IsNothing(m_Transaction) Then
            Throw New DataClientTransactionException("Could not BeginTransaction because the Transaction object is already set.")
        End If
        If Not IsNothing(m_TransactionConn) Then
            Throw New DataClientTransactionException("Could not BeginTransaction because the Transaction connection object is already set.")
        End If

        Dim oConn As OracleConnection = Nothing
        Try
            oConn = New OracleConnection(Me.ConnectionString)
            oConn.Open()
            If iso = IsolationLevel.Unspecified Then
                m_Transaction = oConn.BeginTransaction
            Else
                m_Transaction = oConn.BeginTransaction(iso)
            End If
            ' Assigned last, so a failure before this point leaves both fields empty and a later
            ' retry of BeginTransaction is allowed.
            m_TransactionConn = oConn
        Catch ex As Exception
            If Not oConn Is Nothing Then oConn.Close()
            Throw New DataClientTransactionException("Could not BeginTransaction; " & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "IDataClient Members"

    ''' <summary>
    ''' Unlike the ODBC client, the text follows the current thread culture, so the same value can
    ''' produce different literals on machines with different regional settings.
    ''' </summary>
    Public Overrides Function FormatDate(ByVal dt As Date, Optional ByVal stripTime As Boolean = False) As String
        Dim str As String
        If stripTime Then
            ' The short date form drops the time entirely instead of writing midnight.
            str = "'" & dt.ToShortDateString & "'"
        Else
            str = "'" & dt.ToString & "'"
        End If
        Return str
    End Function

    ''' <summary>
    ''' Quotes the given text unchanged.
    ''' </summary>
    Public Overrides Function FormatDate(ByVal dt As String) As String

        Return "'" & dt.ToString & "'"
    End Function

    ''' <summary>
    ''' Emits the same IsNull(field, value) text as the ODBC client.
    ''' </summary>
    Public Overrides Function IsNullCheck(ByVal fieldName As String, ByVal ReplacementValue As String) As String

        Return "IsNull(" & fieldName & ", " & ReplacementValue & ")"
    End Function

    ''' <summary>
    ''' GetOracleDbType throws ArgumentOutOfRangeException for the DbType values it does not
    ''' support, so building the parameter fails immediately.
    ''' </summary>
    Public Overrides Function NewParameter(ByVal name As String, ByVal datatype As System.Data.DbType, ByVal size As Integer, ByVal srcol As String) As System.Data.IDbDataParameter
        Return New OracleParameter(name, GetOracleDbType(datatype), size, srcol)
    End Function


    Public Overrides Function NewCommand(ByVal conn As System.Data.IDbConnection) As System.Data.IDbCommand
        Return New OracleCommand("", conn)
    End Function

    ''' <summary>
    ''' Creates a new command.  Attempt to attach an existing transaction and associated connection, or create and open a new connection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function NewCommand() As System.Data.IDbCommand
        ' When no transaction is open the new connection is returned already open inside the
        ' command; the caller must close the command's connection after use.
        Dim oCmd As IDbCommand
        '. if transaction in progress use native connection and transaction
        If Me.TransactionIsOpen() Then
            oCmd = New OracleCommand("", Me.TransactionConnection) With {.Transaction = Me.Transaction}
        Else
            '.  if no tran in progress then create new connection
            Dim oconn As New OracleConnection(ConnectionString)
            oconn.Open()
            oCmd = New OracleCommand("", oconn)
        End If
        Return oCmd
    End Function

    ''' <summary>
    ''' Follows the same flow as the ODBC FillTable, using the string-based DataAdapter overload.
    ''' </summary>
    Public Overrides Function FillTable(ByVal _Sql As String) As System.Data.DataTable
        Dim da As OracleDataAdapter = Me.DataAdapter(_Sql)
        Dim dt As New DataTable
        da.Fill(dt)
        da.Dispose()
        Return dt
    End Function

    Public Overrides Function FillTable(ByVal _oSql As CBuildSQL) As DataTable
        '.  get data based on sql text
        Return FillTable(_oSql.SQL)
    End Function

    ''' <summary>
    ''' Same rules as the ODBC DataAdapter: bound to the transaction when one is open, otherwise
    ''' given a connection that was opened to validate it and then closed for Fill to reopen.
    ''' </summary>
    Public Overrides Function DataAdapter(ByVal _sqlCommandText As String) As IDbDataAdapter
        Dim da As OracleDataAdapter = Nothing
        Dim oConn As OracleConnection
        Try
            If TransactionIsOpen() Then
                Dim oCmd As New OracleCommand(_sqlCommandText, Me.TransactionConnection)
                oCmd.Transaction = Me.Transaction
                da = New OracleDataAdapter(oCmd)
            Else
                oConn = New OracleConnection(Me.ConnectionString)
                oConn.Open()
                da = New OracleDataAdapter(_sqlCommandText, oConn)
                oConn.Close()
            End If
        Catch rEx As Exception
            Throw rEx
        Finally
            oConn = Nothing
        End Try
        Return da
    End Function

    ''' <summary>
    ''' Takes a ready-built command, so parameters set by the caller are kept; its Connection and
    ''' Transaction are replaced.
    ''' </summary>
    Public Overloads Function DataAdapter(ByVal _sqlCommand As OracleCommand) As OracleDataAdapter
        Dim da As OracleDataAdapter = Nothing
        Dim oConn As OracleConnection
        Try
            If TransactionIsOpen() Then
                _sqlCommand.Connection = Me.TransactionConnection
                _sqlCommand.Transaction = Me.Transaction
                da = New OracleDataAdapter(_sqlCommand)
            Else
                oConn = New OracleConnection(Me.ConnectionString)
                oConn.Open()
                ' The command must carry the connection before the adapter is built, since the
                ' adapter uses it as its select command.
                _sqlCommand.Connection = oConn
                da = New OracleDataAdapter(_sqlCommand)
                oConn.Close()
            End If
        Catch rEx As Exception
            Throw rEx
        Finally
            oConn = Nothing
        End Try
        Return da
    End Function

    ''' <summary>
    ''' Returns an open connection the caller must close.
    ''' </summary>
    Public Overrides Function GetConnection() As System.Data.IDbConnection
        Dim oConn As New OracleConnection(ConnectionString)
        Try
            oConn.Open()
        Catch ex As Exception
            Throw ex
        End Try
        Return oConn
    End Function

    Public Overrides Function GetSchema() As DataTable
        Dim oConn As New OracleConnection(ConnectionString)
        Dim dt As New DataTable
        Try
            oConn.Open()
            ' The parameterless provider call returns the list of available metadata collections,
            ' whereas the ODBC client returns Tables.
            dt = oConn.GetSchema()
            oConn.Close()
        Catch ex As Exception
            Throw ex
        Finally
            oConn = Nothing
        End Try
        Return dt
    End Function

    Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
        Dim oConn As New OracleConnection(ConnectionString)
        Dim dt As New DataTable
        Try
            oConn.Open()
            dt = oConn.GetSchema(collectionName)
            oConn.Close()
        Catch ex As Exception
            Throw ex
        Finally
            ' Repeated Close releases the connection on the error path and does nothing after a
            ' successful Close.
            oConn.Close()
            oConn = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Restriction values are matched by position against the restrictions Oracle defines for the
    ''' named collection.
    ''' </summary>
    Public Overrides Function GetSchema(ByVal collectionName As String, ByVal restrictionValues() As String) As DataTable
        Dim oConn As New OracleConnection(ConnectionString)
        Dim dt As New DataTable

        Try
            oConn.Open()
            dt = oConn.GetSchema(collectionName, restrictionValues)
            oConn.Close()
        Catch ex As Exception
            Throw ex
        Finally
            oConn.Close()
            oConn = Nothing
        End Try
        Return dt
    End Function

#Region "ExecuteNonQuery"

    ''' <summary>
    ''' Maps generic DbType values to Oracle provider types; types with no mapping throw
    ''' ArgumentOutOfRangeException with a suggested alternative instead of returning a value.
    ''' </summary>
    Protected Function GetOracleDbType(ByVal _DbType As DbType) As OracleDbType
        Dim _OracleDbType As OracleDbType
        Select Case _DbType
            Case DbType.AnsiString : _OracleDbType = OracleDbType.Varchar2
            Case DbType.AnsiStringFixedLength : _OracleDbType = OracleDbType.Char
            Case DbType.Binary : _OracleDbType = OracleDbType.Raw
            Case DbType.Boolean : _OracleDbType = OracleDbType.Boolean
            Case DbType.Byte : _OracleDbType = OracleDbType.Byte
            Case DbType.Currency : Throw New ArgumentOutOfRangeException("Converting from DbType.Currency to a OracleDbType is not supported.  Try using DbType.Decimal.")
            Case DbType.Date : _OracleDbType = OracleDbType.Date
            ' DateTime and Time both map to TimeStamp so fractional seconds are kept.
            Case DbType.DateTime : _OracleDbType = OracleDbType.TimeStamp
            Case DbType.Decimal : _OracleDbType = OracleDbType.Decimal
            Case DbType.Double : _OracleDbType = OracleDbType.Double
            Case DbType.Guid : Throw New ArgumentOutOfRangeException("Converting from DbType.Guid to a OracleDbType is not supported.  Try using DbType.String.")
            Case DbType.Int16 : _OracleDbType = OracleDbType.Int16
            Case DbType.Int32 : _OracleDbType = OracleDbType.Int32
            Case DbType.Int64 : _OracleDbType = OracleDbType.Int64
            ' Object maps to Blob, so such parameters are treated as binary data.
            Case DbType.Object : _OracleDbType = OracleDbType.Blob
            Case DbType.SByte : Throw New ArgumentOutOfRangeException("Converting from DbType.SByte to a OracleDbType is not supported.  Try using DbType.Byte.")
            Case DbType.Single : _OracleDbType = OracleDbType.Single
            ' String maps to the national character type, which stores Unicode; AnsiString above
            ' maps to Varchar2.
            Case DbType.String : _OracleDbType = OracleDbType.NVarchar2
            Case DbType.StringFixedLength : _OracleDbType = OracleDbType.NChar
            Case DbType.Time : _OracleDbType = OracleDbType.TimeStamp
            Case DbType.UInt16 : Throw New ArgumentOutOfRangeException("Converting from DbType.UInt16 to a OracleDbType is not supported.  Try using a different number type.")
            Case DbType.UInt32 : Throw New ArgumentOutOfRangeException("Converting from DbType.UInt32 to a OracleDbType is not supported.  Try using a different number type.")
            Case DbType.UInt64 : Throw New ArgumentOutOfRangeException("Converting from DbType.UInt64 to a OracleDbType is not supported.  Try using a different number type.")
            Case DbType.VarNumeric : Throw New ArgumentOutOfRangeException("Converting from DbType.VarNumeric to a OracleDbType is not supported.  Try using a different number type.")
        End Select
        Return _OracleDbType
    End Function

    ''' <summary>
    ''' Returns the first column of the first row; myResults starts at 0 and is overwritten with the
    ''' provider's result.
    ''' </summary>
    Public Overrides Function ExecuteScalar(ByVal _sSQL As String) As Object
        Dim myResults As Object = 0
        Dim oConn As OracleConnection = Nothing
        Dim oCommand As New OracleCommand(_sSQL)
        oCommand.CommandType = CommandType.Text
        If TransactionIsOpen() Then
            oCommand.Transaction = Me.Transaction
            oCommand.Connection = Me.TransactionConnection
        Else
            oConn = New OracleConnection(Me.ConnectionString)
            oConn.Open()
            oCommand.Connection = oConn
        End If
        Dim bRetry As Boolean = True
        Dim iRetry As Integer = 0
        While bRetry And iRetry <= 2

            Try
                myResults = oCommand.ExecuteScalar()
                bRetry = False
            Catch Eex As OracleException
                ' On an Oracle error the private connection is closed before the exception
                ' propagates; the transaction connection stays open.
                If Not oConn Is Nothing Then oConn.Close()
                Throw Eex
            End Try
        End While
        oCommand = Nothing
        If Not oConn Is Nothing Then
            oConn.Close()
            oConn = Nothing
        End If
        Return myResults
    End Function

    ''' <summary>
    ''' Returns a random delay in milliseconds between 500 and 1500 times the attempt number, upper
    ''' bound exclusive; attempt 2 gives 1000 to 2999. Seeding from the current millisecond gives
    ''' equal results for calls made within the same millisecond.
    ''' </summary>
    Private Function GetRandomSleepMS(Optional ByVal RetryAttempt As Integer = 1) As Integer
        Dim rdm As New Random(Date.Now.Millisecond)
        Return rdm.Next(500 * RetryAttempt, 1500 * RetryAttempt)
    End Function


    ''' <summary>
    ''' Text-type wrapper over the command overload.
    ''' </summary>
    Public Overrides Function ExecuteNonQuery(ByVal _sSQL As String) As Integer
        Dim _oCommand As New OracleCommand(_sSQL)
        _oCommand.CommandType = CommandType.Text
        Return ExecuteNonQuery(_oCommand)
    End Function


    ''' <summary>
    ''' Adds the caller's parameters to a new command; a Nothing array runs the statement without
    ''' parameters.
    ''' </summary>
    Public Overloads Function ExecuteNonQuery(ByVal _sSQL As String, ByVal inputParameters() As OracleParameter, Optional ByVal cmdType As CommandType = CommandType.Text) As Integer
        Dim _oCommand As New OracleCommand(_sSQL)
        _oCommand.CommandType = cmdType
        If Not IsNothing(inputParameters) Then
            For Each p As OracleParameter In inputParameters
                _oCommand.Parameters.Add(p)
            Next
        End If
        Return ExecuteNonQuery(_oCommand)
    End Function


    ''' <summary>
    ''' Returns the affected-row count, or 0 when the command is Nothing; the command passed in is
    ''' disposed and cannot be reused afterwards.
    ''' </summary>
    Public Overrides Function ExecuteNonQuery(ByVal _oCommand As System.Data.IDbCommand) As Integer
        Dim _oConnection As OracleConnection = Nothing
        Dim iCount As Integer = 0
        If Not _oCommand Is Nothing Then
            _oCommand.CommandTimeout = Me.CommandTimeout
            Try
                If TransactionIsOpen() Then
                    _oCommand.Transaction = Me.Transaction
                    ' The connection is taken from the transaction object itself, which is the
                    ' same connection BeginTransaction stored.
                    _oCommand.Connection = Me.Transaction.Connection
                Else
                    _oConnection = New OracleConnection(Me.ConnectionString)
                    _oConnection.Open()
                    _oCommand.Connection = _oConnection
                End If
                Dim bRetry As Boolean = True
                Dim iRetry As Integer = 0
                While bRetry And iRetry <= 2
                    Try
                        iCount = _oCommand.ExecuteNonQuery()
                        bRetry = False
                    Catch Eex As OracleException
                        Throw Eex
                    End Try
                End While
                If Not _oConnection Is Nothing Then _oConnection.Close()
            Catch ex As Exception
                Throw ex
            Finally
                If Not IsNothing(_oCommand) Then
                    ' Clearing detaches the parameter objects from this command before it is
                    ' disposed, so objects from an array given to the overload above can be added
                    ' to another command.
                    _oCommand.Parameters.Clear()
                    _oCommand.Dispose()
                    _oCommand = Nothing
                End If
                If Not _oConnection Is Nothing Then _oConnection.Close()
                _oConnection = Nothing
            End Try
        End If
        Return iCount
    End Function

#End Region

    ''' <summary>
    ''' Builds an Oracle command with the requested type and delegates execution to the command
    ''' overload.
    ''' </summary>
    Public Overrides Function ExecuteReader(ByVal _sSQL As String, ByVal _nCommandType As CommandType) As System.Data.IDataReader
        Dim OracleCmd As New OracleCommand(_sSQL)
        OracleCmd.CommandType = _nCommandType
        Return ExecuteReader(OracleCmd)
    End Function

    Public Overrides Function ExecuteReader(ByVal _sSQL As String) As System.Data.IDataReader
        Return Me.ExecuteReader(_sSQL, CommandType.Text)
    End Function

    ''' <summary>
    ''' Returns Nothing when no command is given; the caller must close the reader.
    ''' </summary>
    Public Overrides Function ExecuteReader(ByVal _oCommand As System.Data.IDbCommand) _
    As System.Data.IDataReader
        Dim _oReader As OracleDataReader = Nothing
        Dim _oConnection As OracleConnection = Nothing
        If Not _oCommand Is Nothing Then
            _oCommand.CommandTimeout = Me.CommandTimeout
            Try
                If TransactionIsOpen() Then
                    _oCommand.Transaction = Me.Transaction
                    _oCommand.Connection = Me.TransactionConnection

                    _oReader = _oCommand.ExecuteReader
                Else
                    _oConnection = New OracleConnection(Me.ConnectionString)
                    _oConnection.Open()
                    _oCommand.Connection = _oConnection

                    ' Closing the returned reader also closes this private connection; in the
                    ' transaction branch the shared connection is left open.
                    _oReader = _oCommand.ExecuteReader(CommandBehavior.CloseConnection)
                End If
            Catch ex As Exception
                ' Reached only when no reader was created, so the private connection would
                ' otherwise stay open.
                If Not _oConnection Is Nothing Then _oConnection.Close()
                Throw ex
            End Try
        End If
        Return _oReader
    End Function

#End Region

End Class
#End If
