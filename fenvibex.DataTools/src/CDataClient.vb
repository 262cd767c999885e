Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' SQL Server implementation of CDataClientBase. An instance holds at most one transaction, in
''' m_Transaction and m_TransactionConn. While that transaction is open, statements run on its
''' connection. Otherwise each call opens its own connection.
''' </summary>
<Serializable()> Public Class CDataClient
  Inherits CDataClientBase

#Region "==========  C O N S T R U C T O R  =============================="

  'Implicit empty public constructor
  Public Sub New()
    MyBase.New()
  End Sub

  'Using ConnectionString
  Public Sub New(ByVal _sConnectionString As String)
    MyBase.New(_sConnectionString)
  End Sub

  'Using 6 Parameters
  Public Sub New(ByVal _sServer As String, ByVal _sDatabase As String, ByVal _sUsername As String, ByVal _sPassword As String, _
                   Optional ByVal _sTrustedConnection As String = vbNullString, Optional ByVal _DSN As String = vbNullString)
    MyBase.New(_sServer, _sDatabase, _sUsername, _sPassword, _sTrustedConnection, _DSN)
  End Sub

#End Region

#Region "==========  P U B L I C   F U N C T I O N S  ====================="

  ''' <summary>
  ''' Begins a Database Transaction
  ''' </summary>
  ''' <remarks>BeginTransaction begins a database transaction.  This enable callers to provide a commit or
  ''' rollback strategy. The Transaction.BeginTransaction function will open a connection to the
  ''' database and begin a new transaction. This transaction must be either committed or rolled back
  ''' using the transaction Commit or Rollback method respectively.
  ''' </remarks>
  Public Overrides Sub BeginTransaction()
    BeginTransaction(Nothing)
  End Sub


  ''' <summary>
  ''' Begins a Database Transaction
  ''' </summary>
  ''' <remarks>BeginTransaction begins a database transaction.  This enable callers to provide a commit or 
  ''' rollback strategy.The BeginTransaction() method will open a connection to the database and begin 
  ''' a new transaction. This transaction must be either committed or rolled back using the transaction 
  ''' Commit() or RollBackTransaction() method respectively.
  ''' </remarks>
  ''' <param name="iso">One of the System.Data.IsolationLevel values that specifies the transaction
  ''' isolation level.</param>
  Public Overrides Sub BeginTransaction(ByVal iso As System.Data.IsolationLevel)
    ' Only one transaction per instance is allowed. A second BeginTransaction throws instead of
    ' nesting or replacing the first.
    If (Not IsNothing(m_Transaction)) Then Throw New DataClientTransactionException("Could not BeginTransaction because the Transaction object is already set.")
    If (Not IsNothing(m_TransactionConn)) Then Throw New DataClientTransactionException("Could not BeginTransaction because the Transaction connection object is already set.")

    Dim oConnection As SqlConnection = Nothing
    Dim oTransaction As SqlTransaction = Nothing

    Try
      'Create new connection
      oConnection = New SqlClient.SqlConnection(ConnectionString)
      oConnection.Open()
      'Begin and set/store objects
      If (iso = Nothing) Then
        oTransaction = oConnection.BeginTransaction()
      Else
        oTransaction = oConnection.BeginTransaction(iso)
      End If
      'set Transaction object
      m_Transaction = oTransaction
      m_TransactionConn = oConnection
    Catch exTrans As Exception
      If (Not IsNothing(oConnection)) Then oConnection.Dispose()
      Throw New DataClientTransactionException("Could not BeginTransaction; " & exTrans.Message, exTrans)
    End Try
  End Sub

  ''' <summary>
  ''' Rollback the current transaction.  
  ''' </summary>
  ''' <remarks>This function will release the transaction connection.
  ''' If there is no Transaction object currently open, nothing will happen.
  ''' </remarks>
  ''' <returns>True if successful, False if not</returns>
  Public Overrides Function RollBackTransaction() As Boolean
    Return RollBackTransaction(vbNullString)
  End Function

  ''' <summary>
  ''' Rollback the current transaction back to a save point, or entire transaction.  
  ''' </summary>
  ''' <param name="SavePointName">Optional SavePoint to rollback to.</param>
  ''' <remarks>This function will release the transaction connection.
  ''' If there is no Transaction object currently open, nothing will happen.
  ''' </remarks>
  ''' <returns>True if successful, False if not</returns>
  Private Overloads Function RollBackTransaction(ByVal SavePointName As String) As Boolean
    Dim bSuccess As Boolean = False
    Try
      ' In VB, comparing a string to vbNullString is also true for "". So both an empty name and
      ' a missing name roll back the whole transaction through the base class instead of going
      ' to a save point.
      If SavePointName = vbNullString Then
        'Call base function
        bSuccess = MyBase.RollBackTransaction()
      Else
        'don't attempt rollback unless both transaction and conn are open
        If TransactionIsOpen() Then
          'If Transaction is not Closed or Broken
          For i As Integer = 0 To 2
            ' This waits while the connection is in any state other than Open, Closed or Broken,
            ' such as Executing or Fetching. It pauses at most three times, for 500-1499,
            ' 1000-2999 and 1500-4499 ms, and stops as soon as the state settles.
            If (Not (m_Transaction.Connection.State = ConnectionState.Open)) And Not (m_Transaction.Connection.State = ConnectionState.Closed) And Not (m_Transaction.Connection.State = ConnectionState.Broken) Then
              System.Threading.Thread.Sleep(GetRandomSleepMS(i + 1))
            Else
              Exit For
            End If
          Next

          ' Rolling back to a save point needs a live connection. On a Closed or Broken
          ' connection nothing is attempted, and the method returns False.
          If Not (m_Transaction.Connection.State = ConnectionState.Closed) And Not (m_Transaction.Connection.State = ConnectionState.Broken) Then
            DirectCast(m_Transaction, SqlTransaction).Rollback(SavePointName)
          End If
        End If
      End If
    Catch ex As Exception
      Dim oSqlEx As SqlException = Nothing
      If TypeOf (ex) Is System.Data.SqlClient.SqlException Then
        oSqlEx = DirectCast(ex, System.Data.SqlClient.SqlException)
      ElseIf (Not IsNothing(ex.InnerException)) AndAlso (TypeOf (ex.InnerException) Is System.Data.SqlClient.SqlException) Then
        oSqlEx = DirectCast(ex.InnerException, System.Data.SqlClient.SqlException)
      End If
      If (Not IsNothing(oSqlEx)) Then
        ' The server raises 3903 when no transaction is active, for example after it has already
        ' rolled back a deadlock victim. This is treated as success, and the stored transaction
        ' and its connection are released so the instance can begin a new transaction.
        Select Case oSqlEx.Number
          Case 3903
            'RollBack requested but no Transaction is active- Set our objects to Nothing
            m_Transaction = Nothing
            Try
              If (Not IsNothing(m_TransactionConn)) Then
                m_TransactionConn.Close()
                m_TransactionConn.Dispose()
              End If
            Finally
              m_TransactionConn = Nothing
            End Try
            bSuccess = True
          ' Any other SQL error, and any non-SQL error, is rethrown unchanged.
          Case Else
            'Nope- unknown error, throw it back
            Throw ex
        End Select
      Else
        'No way to check the error, throw it back
        Throw ex
      End If
    End Try
    Return bSuccess
  End Function

  ''' <summary>
  ''' Clone the current object
  ''' </summary>
  ''' <returns>Returns a new, identical CDataClient object</returns>
  Public Overrides Function Clone() As CDataClientBase
    Dim oClone As New CDataClient()
    oClone.m_bDisposed = Me.m_bDisposed
    oClone.m_sServer = Me.m_sServer
    oClone.m_sUsername = Me.m_sUsername
    oClone.m_sPassword = Me.m_sPassword
    oClone.m_sDatabase = Me.m_sDatabase
    oClone.m_sTrustedConnection = Me.m_sTrustedConnection
    oClone.m_sDSN = Me.m_sDSN
    oClone.m_nCmdTimeout = Me.m_nCmdTimeout
    oClone.m_sProvider = Me.m_sProvider
    oClone.m_sDataSource = Me.m_sDataSource
    ' The clone copies only connection settings. It never shares the source's transaction, so
    ' its statements run on their own connections even while the source is mid-transaction.
    oClone.m_Transaction = Nothing
    oClone.m_TransactionConn = Nothing
    Return oClone
  End Function

  ''' <summary>
  ''' Public function to create and Fill a DataTable object to using a SQL Statement
  ''' </summary>
  ''' <param name="_Sql">SQL Statement to execute.</param>
  ''' <returns>DataTable filled with result set (if no results, row count is zero- does not return nothing)</returns>
  Public Overrides Function FillTable(ByVal _Sql As String) As DataTable
    ' This cast requires DataAdapter to return a SqlDataAdapter. An override of DataAdapter must
    ' keep doing so.
    Dim oDataAdapter As SqlDataAdapter = DirectCast(DataAdapter(_Sql), SqlDataAdapter)
    Dim dt As New DataTable

    ' Fill opens the adapter's closed connection and closes it again when done. Inside a
    ' transaction the connection is already open and stays open.
    oDataAdapter.Fill(dt)
    oDataAdapter.Dispose()

    Return dt
  End Function

  ''' <summary>
  ''' Public function to create and Fill a DataTable object to using a CBuildSQL object
  ''' </summary>
  ''' <param name="_oSql">CBuildSQL object to execute.</param>
  ''' <returns>DataTable filled with result set (if no results, row count is zero- does not return nothing)</returns>
  Public Overrides Function FillTable(ByVal _oSql As CBuildSQL) As DataTable
    Return FillTable(_oSql.SQL)
  End Function

#Region "Fill Subs"

  ''' <summary>
  ''' Fills a DataTable as a ByRef Parameter of a Sub.
  ''' </summary>
  ''' <param name="dt">DataTable to be filled</param>
  ''' <param name="_Sql">String SQL statement to execute</param>
  Public Overloads Sub FillTable(ByRef dt As DataTable, ByVal _Sql As String)
    Dim oDataAdapter As SqlDataAdapter = DirectCast(DataAdapter(_Sql), SqlDataAdapter)
    ' Rows are added to the caller's table. Existing rows are kept, and if dt has a primary key,
    ' matching rows are updated instead of duplicated.
    oDataAdapter.Fill(dt)
    oDataAdapter.Dispose()
  End Sub

#End Region

  ''' <summary>
  ''' Overloaded- Formats a Date to be correctly interpolated into a SQL Statement
  ''' </summary>
  ''' <param name="dt">DateTime to be formatted into string</param>
  ''' <returns>DateTime in single quotes, ready to be inserted into a SQL Statement</returns>
  Public Overrides Function FormatDate(ByVal dt As DateTime, Optional ByVal stripTime As Boolean = False) As String
    If stripTime Then
      ' The text uses a culture-independent ISO format that the server parses the same way
      ' under any language or date format setting.
      Return "'" & dt.Date.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"
    Else
      Return "'" & dt.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"
    End If
  End Function

  ''' <summary>
  ''' Overloaded- Formats a Date to be correctly interpolated into a SQL Statement
  ''' </summary>
  ''' <param name="dt">String to be formatted into Date</param>
  ''' <returns>DateTime in single quotes, ready to be inserted into a SQL Statement</returns>
  Public Overrides Function FormatDate(ByVal dt As String) As String
    ' The string is wrapped in quotes as given. It is not parsed or validated as a date.
    Return "'" & dt.ToString & "'"
  End Function

  ''' <summary>
  ''' Creates a SQL-friendly null check for SQL Server
  ''' </summary>
  ''' <param name="fieldName">Field to be checked for null</param>
  ''' <param name="ReplacementValue">Value to be inserted instead of null</param>
  ''' <returns>SQL-ready Null Check</returns>
  ''' <remarks>
  ''' Instantiate a Statement and use it's NullCheck Function:<br />
  ''' <c>MyClient.IsNullCheck("BOL.HWBL_NUMB", "'Null'")</c><br />
  ''' Which will return the string:  <c>IsNull(BOL.HWBL_NUMB, 'Null')</c>
  ''' For SQL Server  it will return <c>ISNULL(MyTable.MyMember, 0)</c></remarks>
  Public Overloads Overrides Function IsNullCheck(ByVal fieldName As String, ByVal ReplacementValue As String) As String
    ' Both arguments are inserted verbatim. A string replacement must carry its own quotes, for
    ' example "'Null'", while a number is passed bare.
    Return "IsNull(" & fieldName & ", " & ReplacementValue & ")"
  End Function

  ''' <summary>
  ''' Utility function to easily create Parameter object for Stored Procedures
  ''' </summary>
  ''' <param name="name">Name of parameter</param>
  ''' <param name="datatype">Datatype to contain</param>
  ''' <param name="size">Size of parameter to pass</param>
  ''' <param name="srcol">Source Column to map to</param>
  ''' <returns>Parameter object to be used in 
  ''' ExecStoredProcedure or ExecStoredProcedureReader 
  ''' functions</returns>
  Public Overloads Overrides Function NewParameter(ByVal name As String, _
                   ByVal datatype As DbType, _
                   ByVal size As Integer, _
                   ByVal srcol As String) As IDbDataParameter
    ' The DbType is mapped to a SqlDbType. The source column is used by data adapters when they
    ' map parameters to table columns.
    Return New SqlParameter(name, Me.GetSqlDbType(datatype), size, srcol)
  End Function

  ''' <summary>
  ''' Create New SqlCommand Object
  ''' </summary>
  ''' <param name="conn">Connection object to execute Command object against </param>
  ''' <returns>Returns new SqlCommand object</returns>
  Public Overrides Function NewCommand(ByVal conn As System.Data.IDbConnection) As System.Data.IDbCommand
    ' The command text starts empty, and the caller must set it before executing.
    Return New SqlCommand("", DirectCast(conn, SqlConnection))
  End Function

  ''' <summary>
  ''' Creates a DataAdapter for a SQL Statement.  Adapter does not
  ''' remain in scope for pooling- good for "Fire and Forget" strategies
  ''' </summary>
  ''' <returns>DataAdapter for the SQL Statement</returns>
  Public Overloads Overrides Function DataAdapter(ByVal _sqlCommandText As String) As IDbDataAdapter
    Dim conn As SqlConnection
    Dim da As SqlDataAdapter = Nothing
    Try
      If TransactionIsOpen() Then
        Dim cmd As New SqlCommand(_sqlCommandText, TransactionConnection(), Transaction())
        da = New SqlDataAdapter(cmd)
      Else
        conn = New SqlConnection(ConnectionString)
        conn.Open()
        da = New SqlDataAdapter(_sqlCommandText, conn)
        ' The connection is closed right after the adapter is built. Fill reopens it when the
        ' adapter is used.
        conn.Close()
      End If
    Catch ex As Exception
      Throw ex
    Finally
      conn = Nothing
    End Try
    Return da
  End Function

  ''' <summary>
  ''' Creates a DataAdapter for a SqlCommand.  Adapter does not
  ''' remain in scope for pooling- good for "Fire and Forget" strategies
  ''' </summary>
  ''' <returns>DataAdapter for the SqlCommand</returns>
  Public Overloads Function DataAdapter(ByVal _sqlCommand As SqlCommand) As SqlDataAdapter
    Dim conn As SqlConnection
    Dim da As SqlDataAdapter = Nothing
    Try
      If TransactionIsOpen() Then
        ' The caller's command is modified: its Connection and Transaction are replaced by this
        ' client's.
        _sqlCommand.Connection = TransactionConnection()
        _sqlCommand.Transaction = Transaction()
        da = New SqlDataAdapter(_sqlCommand)
      Else
        conn = New SqlConnection(ConnectionString)
        conn.Open()
        _sqlCommand.Connection = conn
        da = New SqlDataAdapter(_sqlCommand)
        conn.Close()
      End If
    Catch ex As Exception
      Throw ex
    Finally
      conn = Nothing
    End Try
    Return da
  End Function

  ''' <summary>
  ''' Returns an Open SqlConnection to be used for SQL transactions.
  ''' This COnnection must be Closed or Disposed by the caller!
  ''' </summary>
  ''' <returns>SqlConnection with a valid, open ConnectionString</returns>
  Public Overrides Function GetConnection() As System.Data.IDbConnection
    Dim oConnection As SqlClient.SqlConnection

    'Create new connection
    oConnection = New SqlClient.SqlConnection(ConnectionString)
    Try
      'Open
      oConnection.Open()
    Catch ex As Exception
      Throw ex
    End Try
    ' The caller owns the returned open connection. It is never enlisted in this instance's
    ' transaction.
    Return oConnection
  End Function

  ''' <summary>
  ''' Retrieves table database schema from a SQL Server Database
  ''' </summary>
  ''' <returns>Returns DataTable containing schema on all tables contained in the SQL Server database</returns>
  Public Overrides Function GetSchema() As DataTable
    Dim conn As New SqlClient.SqlConnection(ConnectionString)
    Dim dt As New DataTable
    Try
      conn.Open()
      ' The tables, as the Access and ODBC clients return them.
      dt = conn.GetSchema("Tables")
      conn.Close()
    Catch ex As Exception
      Throw ex
    Finally
      conn = Nothing
    End Try
    Return dt
  End Function

  ''' <summary>
  ''' Retrieves database schema from a SQL Server Database
  ''' </summary>
  ''' <returns>Returns DataTable containing schema on either columns or indexes for each table contained in the SQL Server database</returns>
  Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
    Dim conn As New SqlClient.SqlConnection(ConnectionString)
    Dim dt As New DataTable
    Try
      conn.Open()
      dt = conn.GetSchema(collectionName)
      conn.Close()
    Catch ex As Exception
      Throw ex
    Finally
      conn.Dispose()
      conn = Nothing
    End Try
    Return dt
  End Function

  ''' <summary>
  ''' Retrieves database schema information about a table from a SQL Server Database
  ''' </summary>
  ''' <returns>Returns DataTable containing schema on either columns or indexes for each table contained in the SQL Server database</returns>
  Public Overrides Function GetSchema(ByVal collectionName As String, ByVal restrictionValues() As String) As DataTable
    Dim conn As New SqlClient.SqlConnection(ConnectionString)
    Dim dt As New DataTable
    Try
      conn.Open()
      ' Restriction values follow the collection's restriction order. A Nothing entry means no
      ' filter at that position.
      dt = conn.GetSchema(collectionName, restrictionValues)
      conn.Close()
    Catch ex As Exception
      Throw ex
    Finally
      conn.Dispose()
      conn = Nothing
    End Try
    Return dt
  End Function


#End Region

#Region "==========  E X E C U T E   F U N C T I O N S  =================="

  ''' <summary>
  ''' Opens a Connection and executes the SQL command; returns first column.
  ''' The method returns String, but uses Object as return type to prevent a crash if the type is different
  ''' </summary>
  ''' <param name="_sSQL">SQL Command as string to be executed</param>
  ''' <returns>First column of the first row, cast as an Object</returns>
  Public Overrides Function ExecuteScalar(ByVal _sSQL As String) As Object
    Dim oResult As Object = 0
    Dim conn As SqlConnection = Nothing
    ' The Static counter is kept per instance across calls. Every attempt inside a transaction
    ' gets a new save point name, for example DeadlockSavePoint1, then DeadlockSavePoint2 on the
    ' retry. The rollback after a deadlock targets the save point set just before the failed
    ' attempt.
    Static RetryAttempt As Integer = 0
    Dim cmd As New SqlCommand(_sSQL)

    Try
      cmd.CommandType = CommandType.Text
      cmd.CommandTimeout = CommandTimeout
      If TransactionIsOpen() Then
        cmd.Transaction = Transaction()
        cmd.Connection = TransactionConnection()
      Else
        'Create new connection
        conn = New SqlConnection(ConnectionString)
        conn.Open()
        cmd.Connection = conn
      End If

      'Declare Variables here to avoid crashing in the catch handler if not assigned/change
      Dim bContinue As Boolean = True
      Dim cycles As Integer = 0

      'Wrap Command.ExecuteScalar within a While loop to retry if deadlocked status is encountered
      While (bContinue And cycles <= 2)
        Try
          'Set a Save Point so we don't rollback the entire chain for a deadlock
          If TransactionIsOpen() Then 'this makes it possible for someone to submit a TransactionConnection assuming the responsibility of setting Savepoints.
            RetryAttempt += 1
            cmd.Transaction.Save("DeadlockSavePoint" + RetryAttempt.ToString)
          End If
          oResult = cmd.ExecuteScalar
          bContinue = False
        Catch ex As SqlException
          ' 1205 is the SQL Server deadlock-victim error. Only this error is retried; every
          ' other SqlException goes straight to the outer handler.
          If ex.Number = 1205 Then  'Deadlocked; roll back to the save point and retry
            If (Not bContinue) Or (cycles >= 2) Then
              Throw ex 'Something went horribly wrong for this to happen
            Else
              'Attempt to Release the Transaction
              If TransactionIsOpen() Then
                'Rollback only to Save Point if Transaction is open; otherwise "there is no Savepoint named 'DeadlockSavePoint' within the current transaction"
                RollBackTransaction("DeadlockSavePoint" + RetryAttempt.ToString)
              End If
              'Sleep for a sec and try again
              cycles += 1
              ' The pause grows with each retry: 500-1499 ms after the first deadlock, then
              ' 1000-2999 ms after the second.
              System.Threading.Thread.Sleep(GetRandomSleepMS(cycles))
            End If
          Else 'We've encountered something unexpected; pass it back up the chain
            Throw ex
          End If
        End Try
      End While
    Catch ex As Exception 'We've encountered something random; roll back to the last save point
      ' This also catches the rethrown final deadlock. Inside a transaction it rolls back once
      ' more to the latest save point. If the server has already ended the transaction, the 3903
      ' handling clears the stored transaction.
      cmd.Cancel()
      If TransactionIsOpen() Then
        RollBackTransaction("DeadlockSavePoint" + RetryAttempt.ToString)
      End If
      Throw ex
    Finally
      ' Only a connection opened by this call is closed. The transaction connection stays open
      ' for later statements.
      cmd.Dispose()
      cmd = Nothing
      If Not conn Is Nothing Then
        conn.Close()
        conn.Dispose()
        conn = Nothing
      End If
    End Try

    ' ExecuteScalar returns Nothing when the query yields no rows and DBNull.Value when the
    ' first column is NULL. Callers must check for both before converting.
    Return oResult
  End Function

  ''' <summary>
  ''' The range is 500*n to 1500*n-1 ms because Random.Next excludes its upper bound. For example,
  ''' n = 2 gives 1000-2999 ms. The seed is the current millisecond (0-999), so calls made within
  ''' the same millisecond get the same pause.
  ''' </summary>
  Private Function GetRandomSleepMS(Optional ByVal RetryAttempt As Integer = 1) As Integer
    'Randomize; create seed based on current Millisecond Time
    Dim MyRandomGenerator As New Random(System.DateTime.Now.Millisecond)
    'Now return a random Sleep value between .5 and 1.5 seconds
    Return MyRandomGenerator.Next(500 * RetryAttempt, 1500 * RetryAttempt)
  End Function

  ''' <summary>
  ''' Execute SQL Statements that do not return result sets (UPDATE, INSERT, CREATE, DROP, etc)
  ''' Overridable to allow inheriting objects to customize this.
  ''' </summary>
  ''' <param name="_sSQL">SQL statement to be executed as string</param>
  ''' <returns>the number of rows affected</returns>
  Public Overrides Function ExecuteNonQuery(ByVal _sSQL As String) As Integer
    Dim cmd As New SqlCommand(_sSQL)
    cmd.CommandType = CommandType.Text

    ' String statements go through the command overload so they get the same timeout,
    ' transaction enlistment and deadlock retry.
    Return ExecuteNonQuery(cmd)
  End Function

  ''' <summary>
  ''' Execute SQL Statements that do not return result sets (UPDATE, INSERT, CREATE, DROP, etc)
  ''' Overridable to allow inheriting objects to customize this.
  ''' </summary>
  ''' <param name="_oCommand">Command object to be executed</param>
  ''' <returns>the number of rows affected</returns>
  Public Overrides Function ExecuteNonQuery(ByVal _oCommand As System.Data.IDbCommand) As Integer
    ' This counter is separate from the one in ExecuteScalar. It also grows per instance for
    ' every attempt made inside a transaction.
    Static RetryAttempt As Integer = 0
    Dim conn As SqlConnection = Nothing
    Dim rowsAffected As Integer = 0

    ' A Nothing command is not executed, and 0 rows affected is returned.
    If Not (_oCommand Is Nothing _
    ) Then
      _oCommand.CommandTimeout = CommandTimeout   'Assign timeout value

      Try
        'Check for Transaction
        If (TransactionIsOpen()) Then
          _oCommand.Transaction = Transaction
          _oCommand.Connection = Transaction.Connection
        Else
          'Create new connection
          conn = New SqlConnection(ConnectionString)
          conn.Open()
          _oCommand.Connection = conn
        End If

        'Declare Variables here to avoid crashing in the catch handler if not assigned/change
        Dim bContinue As Boolean = True
        Dim cycles As Integer = 0

        'Wrap Command.ExecuteNonQuery within a While loop to retry if deadlocked status is encountered
        While (bContinue And cycles <= 2)
          Try
            'Set a Save Point so we don't rollback the entire chain for a deadlock
            If TransactionIsOpen() Then 'this makes it possible for someone to submit a TransactionConnection assuming the responsibility of setting Savepoints.
              RetryAttempt += 1
              DirectCast(_oCommand.Transaction, SqlTransaction).Save("DeadlockSavePoint" + RetryAttempt.ToString)
            End If
            rowsAffected = _oCommand.ExecuteNonQuery
            bContinue = False
          Catch ex As SqlException
            If ex.Number = 1205 Then  'Deadlocked; roll back to the save point and retry
              If (Not bContinue) Or (cycles >= 2) Then
                Throw ex 'Something went horribly wrong for this to happen
              Else
                'Attempt to Release the Transaction
                If TransactionIsOpen() Then
                  'Rollback only to Save Point if Transaction is open; otherwise "there is no Savepoint named 'DeadlockSavePoint' within the current transaction"
                  RollBackTransaction("DeadlockSavePoint" + RetryAttempt.ToString)
                End If
                'Sleep for a sec and try again
                cycles += 1
                System.Threading.Thread.Sleep(GetRandomSleepMS(cycles))
              End If
            Else 'We've encountered something unexpected; pass it back up the chain
              Throw ex
            End If
          End Try
        End While

        ' Only a connection created by this call is closed here. The transaction connection is
        ' left open.
        If Not conn Is Nothing Then conn.Close()
      Catch ex As Exception 'We've encountered something random; roll back to the last save point
        DirectCast(_oCommand, SqlCommand).Cancel()
        If TransactionIsOpen() Then RollBackTransaction("DeadlockSavePoint" + RetryAttempt.ToString)
        Throw ex
      Finally
        _oCommand = Nothing
        If Not conn Is Nothing Then conn.Dispose()
        conn = Nothing
      End Try
    End If
    Return rowsAffected
  End Function

  ''' <summary>
  ''' Provides a very fast way to read SQL Statement results without buffering the record or firing events. 
  ''' Use only when you need to iterate over the results once; 
  ''' Use with ExecuteReader in a While Loop to read the results
  ''' </summary>
  ''' <param name="_sSQL">SQL Statement to execute</param>
  ''' <param name="_nCommandType">CommandType of the SQL statement</param>
  Public Overrides Function ExecuteReader(ByVal _sSQL As String, ByVal _nCommandType As System.Data.CommandType) As System.Data.IDataReader
    Dim cmd As New SqlCommand(_sSQL)
    cmd.CommandType = _nCommandType

    Return ExecuteReader(cmd)
  End Function

  ''' <summary>
  ''' Provides a very fast way to read SQL Statement results without buffering the record or firing events. 
  ''' Use only when you need to iterate over the results once; 
  ''' Use with ExecuteReader in a While Loop to read the results
  ''' </summary>
  ''' <param name="_sSQL">SQL Statement to execute</param>
  Public Overrides Function ExecuteReader(ByVal _sSQL As String) As System.Data.IDataReader
    Return ExecuteReader(_sSQL, CommandType.Text)
  End Function

  ''' <summary>
  ''' Provides a very fast way to read SQL Statement results without buffering the record or firing events. 
  ''' Use only when you need to iterate over the results once; 
  ''' Use with ExecuteReader in a While Loop to read the results
  ''' </summary>
  ''' <param name="_oCommand">Command object to execute.</param>
  ''' <remarks>Outside a transaction the connection is closed when the reader is closed.</remarks>
  Public Overrides Function ExecuteReader(ByVal _oCommand As System.Data.IDbCommand) As IDataReader
    Dim conn As SqlConnection = Nothing
    Dim myReader As SqlClient.SqlDataReader = Nothing

    ' A Nothing command returns Nothing instead of a reader.
    If Not (_oCommand Is Nothing _
    ) Then
      _oCommand.CommandTimeout = CommandTimeout
      Try
        If (TransactionIsOpen()) Then 'File into existing Transaction object
          _oCommand.Transaction = Transaction
          _oCommand.Connection = TransactionConnection
          ' The reader keeps the transaction connection busy. Until it is closed, SqlClient
          ' rejects other commands on that connection unless multiple active result sets are
          ' enabled.
          myReader = _oCommand.ExecuteReader  'Do not close the connection/reader here, will be handled
        Else 'Create a new connection object and let the Reader close the connection when it disposes.
          conn = New SqlConnection(ConnectionString)
          conn.Open()
          _oCommand.Connection = conn
          ' CloseConnection ties the new connection's lifetime to the reader. The caller must
          ' close or dispose the reader, or the connection stays open.
          myReader = _oCommand.ExecuteReader(CommandBehavior.CloseConnection)
        End If
      Catch ex As Exception
        If Not conn Is Nothing Then conn.Dispose()
        Throw ex
      End Try
    End If
    Return myReader
  End Function

#End Region

End Class
