' Implements the data client for Access databases over OLE DB, choosing the Jet or ACE provider
' and optionally adding a Mode key to the connection string. Every query, command, schema and
' transaction method gets the single connection through MyConnection, which creates and opens it
' on first use and again after Close has discarded it, so changes to the connection string only
' apply after a Close. Commands join the base class's transaction whenever one is open. Shared
' helpers quote dates as Jet literals, compact a Jet file through the JRO COM engine, and list
' users from the database's lock file.
Option Explicit On
Option Strict On

Imports System.Data
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Globalization

<Serializable()> _
Partial Public Class CAccessDataClient
    Inherits CDataClientBase

    ''' <summary>
    ''' The one connection all methods use; MyConnection creates and opens it lazily, and Close sets
    ''' it back to Nothing so the next use builds a fresh one from the current ConnectionString.
    ''' </summary>
    Private m_oConn As OleDbConnection
    Private disposed As Boolean = False
    ''' <summary>
    ''' Provider set by the parameterless constructor, and by DataSource for any file whose
    ''' extension is not ".accdb".
    ''' </summary>
    Private Const DefaultProvider As String = "Microsoft.Jet.OLEDB.4.0"

    '' Access Specific
    Private m_ConnectionMode As ConnectionMode = fenvibex.DataTools.ConnectionMode.adModeUnknown

#Region " Properties "
    Public Overrides ReadOnly Property ConnectionString As String
        Get
            Dim strConn As String = MyBase.ConnectionString
            ' The Mode key is appended only once a mode has been chosen; with adModeUnknown the
            ' base string comes back unchanged, and "#0" writes the enum's integer with at least
            ' one digit.
            If m_ConnectionMode <> fenvibex.DataTools.ConnectionMode.adModeUnknown Then
                strConn += String.Format("Mode={0:#0};", Convert.ToInt32(m_ConnectionMode))
            End If
            Return strConn
        End Get
    End Property

    Public Property ConnectionMode() As ConnectionMode
        Get
            Return m_ConnectionMode
        End Get
        Set(ByVal Value As ConnectionMode)
            '
            ' Changing the ConnectionMode only takes effect on the next
            ' connection, so the current one is closed
            '
            If (Value <> m_ConnectionMode) Then
                m_ConnectionMode = Value
                ' With the connection dropped, MyConnection rebuilds it on its next use from a
                ' ConnectionString that now carries the new Mode.
                Me.Close()
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Closes and disposes the shared connection, swallowing any error from closing, and always
    ''' returns True; with no connection it does nothing. Afterwards m_oConn is Nothing, so the next
    ''' data call opens a new connection.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        If Not m_oConn Is Nothing Then
            Try
                If m_oConn.State <> ConnectionState.Closed Then
                    m_oConn.Close()

                    '' Make sure it's actually closed
                    Dim i As Integer = 0
                    ' Polls once a second for up to ConnectionTimeout seconds; with a timeout of
                    ' 15 it waits at most about 15 seconds, then disposes anyway.
                    While i < m_oConn.ConnectionTimeout
                        If m_oConn.State = ConnectionState.Closed Then
                            'Closed
                            Exit While
                        End If

                        i = i + 1
                        Threading.Thread.Sleep(1000)
                    End While
                End If
            Catch ex As Exception
            End Try

            m_oConn.Dispose()
            m_oConn = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Every data method reaches the database through this getter, so a closed or discarded
    ''' connection is reopened transparently; ConnectionString is read only when the connection
    ''' object is created.
    ''' </summary>
    Private ReadOnly Property MyConnection() As OleDbConnection
        '' Make sure the connection is open; automagically if necessary.
        Get
            If m_oConn Is Nothing Then
                m_oConn = New System.Data.OleDb.OleDbConnection(ConnectionString)
            End If
            If m_oConn.State = ConnectionState.Closed Then
                m_oConn.Open()
            End If
            Return m_oConn
        End Get
    End Property

#Region " Constructors "
    Public Sub New()
        MyBase.New()
        ' Only this constructor sets the Jet provider; the others leave the provider to the base
        ' class or to a later DataSource assignment.
        Me.Provider = DefaultProvider

    End Sub 'New

    Public Sub New(ByVal _sConnectionString As String)
        MyBase.New(_sConnectionString)
    End Sub 'New

    Public Sub New(ByVal _sServer As String, _
                   ByVal _sDatabase As String, _
                   ByVal _sUsername As String, _
                   ByVal _sPassword As String, _
                   Optional ByVal _sTrustedConnection As String = Nothing, _
                   Optional ByVal _DSN As String = Nothing, _
                   Optional ByVal connectionMode As ConnectionMode = fenvibex.DataTools.ConnectionMode.adModeUnknown)
        MyBase.New(_sServer, _sDatabase, _sUsername, _sPassword, _sTrustedConnection, _DSN)
        m_ConnectionMode = connectionMode
    End Sub 'New
#End Region


#Region " Transactions "
    Public Overrides Sub BeginTransaction()
        ' Zero is not a named IsolationLevel member; the overload below treats it as "no level
        ' given" and lets the provider use its default.
        Me.BeginTransaction(CType(0, IsolationLevel))
    End Sub
    Public Overrides Sub BeginTransaction(ByVal iso As System.Data.IsolationLevel)
        ' Only one transaction may be held per client; a second call while one is stored throws
        ' instead of nesting.
        If Not IsNothing(m_Transaction) Then
            Throw New DataClientTransactionException("Could not BeginTransaction because the Transaction object is already set.")
        End If
        Try
            If iso = 0 Then
                m_Transaction = Me.MyConnection.BeginTransaction()
            Else
                m_Transaction = Me.MyConnection.BeginTransaction(iso)
            End If
        Catch ex As Exception
            ' Any failure, including failure to open the connection, is rethrown with the original
            ' exception kept as the inner exception.
            Throw New DataClientTransactionException("Could not BeginTransaction; " & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region " Public "
    Public Overrides Property DataSource As String
        Get
            Return MyBase.DataSource
        End Get
        Set(value As String)
            MyBase.DataSource = value

            ' A path such as "C:\db\data.accdb" switches to the ACE provider; any other extension,
            ' such as ".mdb", falls back to Jet.
            If System.IO.Path.GetExtension(value) = ".accdb" Then
                Me.m_sProvider = "Microsoft.ACE.OLEDB.12.0"
            Else
                Me.m_sProvider = DefaultProvider
            End If
        End Set
    End Property

    Public Overrides Function FillTable(ByVal _Sql As String) As System.Data.DataTable
        ' The adapter joins any open transaction; Fill runs on the already opened shared
        ' connection, and the adapter is disposed before the table is returned.
        Dim da As OleDbDataAdapter = DirectCast(Me.DataAdapter(_Sql), OleDbDataAdapter)
        Dim dt As New DataTable
        da.Fill(dt)
        da.Dispose()
        Return dt
    End Function

    Public Overrides Function FillTable(ByVal _oSql As CBuildSQL) As System.Data.DataTable
        ' Runs the full statement CBuildSQL assembles: base text plus its WHERE, GROUP BY, HAVING
        ' and ORDER BY clauses.
        Return Me.FillTable(_oSql.SQL)
    End Function

    ''' <summary>
    ''' Access date literals are enclosed in # signs. The text uses the ISO date format,
    ''' and stripTime keeps only the date.
    ''' </summary>
    Public Overrides Function FormatDate(ByVal dt As Date, Optional ByVal stripTime As Boolean = False) As String
        If stripTime Then
            Return "#" + dt.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) + "#"
        Else
            Return "#" + dt.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "#"
        End If
    End Function

    Public Overrides Function FormatDate(ByVal dt As String) As String
        Return "#" + dt + "#"
    End Function

    Public Overrides Function IsNullCheck(ByVal fieldName As String, ByVal ReplacementValue As String) As String
        ' For fieldName "Qty" and ReplacementValue "0" this yields "IIF(IsNull(Qty), 0, Qty)";
        ' both arguments are inserted verbatim, so they must already be valid Jet expressions.
        Return "IIF(IsNull(" & fieldName & "), " & ReplacementValue & ", " & fieldName & ")"
    End Function

    Public Overrides Function NewParameter(ByVal name As String, ByVal datatype As System.Data.DbType, ByVal size As Integer, ByVal srcol As String) As System.Data.IDbDataParameter
        Return New OleDbParameter(name, Me.GetOleDbType(datatype), size, srcol)
    End Function

    Public Overrides Function NewCommand(ByVal conn As System.Data.IDbConnection) As System.Data.IDbCommand
        ' The supplied connection is ignored; the command is always bound to this client's own
        ' connection.
        Return Me.NewCommand()
    End Function

    Public Overloads Function NewCommand() As System.Data.IDbCommand
        Return New OleDbCommand("", Me.MyConnection)
    End Function


    Public Overrides Function DataAdapter(ByVal _sqlCommandText As String) As System.Data.IDbDataAdapter
        Dim adapter As OleDbDataAdapter = Nothing
        Try
            If Me.TransactionIsOpen Then
                ' ADO.NET requires each command on a connection with a pending local transaction
                ' to carry that transaction, so the adapter is built around an explicitly enlisted
                ' command rather than from text alone.
                Dim comm As New OleDbCommand(_sqlCommandText, Me.MyConnection, DirectCast(Me.Transaction, OleDbTransaction))
                adapter = New OleDbDataAdapter(comm)
            Else
                adapter = New OleDbDataAdapter(_sqlCommandText, Me.MyConnection)
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return adapter
    End Function

    Public Overrides Function GetConnection() As System.Data.IDbConnection
        Return Me.MyConnection
    End Function


    Public Overrides Function GetSchema() As DataTable
        Return Me.MyConnection.GetSchema("Tables")
    End Function

    Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
        Return Me.MyConnection.GetSchema(collectionName)
    End Function

    Public Overrides Function GetSchema(ByVal collectionName As String, ByVal restrictionValues() As String) As DataTable
        Return Me.MyConnection.GetSchema(collectionName, restrictionValues)
    End Function

    Public Overrides Function ExecuteScalar(ByVal _sSQL As String) As Object
        Dim objReturnVal As Object = Nothing
        Dim oCommand As New OleDbCommand(_sSQL)
        oCommand.CommandType = CommandType.Text
        oCommand.CommandTimeout = Me.CommandTimeout
        ' Joins an open transaction for the same reason as DataAdapter; the timeout comes from the
        ' base class's CommandTimeout.
        If Me.TransactionIsOpen Then
            oCommand.Transaction = DirectCast(Me.Transaction, OleDbTransaction)
        End If
        oCommand.Connection = Me.MyConnection
        objReturnVal = oCommand.ExecuteScalar()
        oCommand = Nothing
        Return objReturnVal
    End Function

    ' Jet runs one statement per command. @@IDENTITY is kept per connection, and this client
    ' keeps its one connection open, so the key read is this insert's.
    Public Overrides Function ExecuteInsert(ByVal _sSQL As String) As Object
        Me.ExecuteNonQuery(_sSQL)
        Return Me.ExecuteScalar("SELECT @@IDENTITY")
    End Function

    Public Overrides Function ExecuteNonQuery(ByVal _sSQL As String) As Integer
        Dim oCommand As New OleDbCommand(_sSQL)
        oCommand.CommandType = CommandType.Text

        ' Delegates so that timeout, transaction and connection are applied in one place.
        Return Me.ExecuteNonQuery(oCommand)
    End Function

    Public Overrides Function ExecuteNonQuery(ByVal _oCommand As System.Data.IDbCommand) As Integer

        Dim nRecsAffected As Integer = 0
        ' A Nothing command executes nothing and returns 0.
        If Not _oCommand Is Nothing Then

            _oCommand.CommandTimeout = Me.CommandTimeout

            Try
                If Me.TransactionIsOpen Then
                    ' Must be set before executing: a command on a connection with a pending
                    ' transaction fails unless it is enlisted in that transaction.
                    _oCommand.Transaction = Me.Transaction
                End If
                _oCommand.Connection = Me.MyConnection
                nRecsAffected = _oCommand.ExecuteNonQuery()
            Catch exp As Exception
                Throw exp
            Finally
                _oCommand = Nothing
            End Try
        End If
        Return nRecsAffected
    End Function

    Public Overrides Function ExecuteReader(ByVal _sSQL As String, ByVal _nCommandType As System.Data.CommandType) As System.Data.IDataReader
        Dim oCommand As New OleDbCommand(_sSQL)
        oCommand.CommandType = _nCommandType
        Return Me.ExecuteReader(oCommand)
    End Function

    Public Overrides Function ExecuteReader(ByVal _sSQL As String) As System.Data.IDataReader
        Return Me.ExecuteReader(_sSQL, CommandType.Text)
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing command; otherwise the reader is left open on the shared
    ''' connection and the caller must close it.
    ''' </summary>
    Public Overrides Function ExecuteReader(ByVal _oCommand As System.Data.IDbCommand) As System.Data.IDataReader
        Dim dataReader As OleDbDataReader = Nothing

        If Not _oCommand Is Nothing Then
            _oCommand.CommandTimeout = Me.CommandTimeout

            Try
                If Me.TransactionIsOpen Then
                    _oCommand.Transaction = Me.Transaction
                End If
                _oCommand.Connection = Me.MyConnection
                dataReader = CType(_oCommand.ExecuteReader(), OleDbDataReader)
            Catch exp As Exception
                Throw exp
            End Try
        End If

        Return dataReader
    End Function


#Region " Value Functions "
    ''' <summary>
    ''' Quote the date argument properly for Access.  Very useful
    ''' for generating valid SQL code, as dates are enclosed in # signs
    ''' for Access.
    ''' </summary>
    ''' <param name="d">value to be quoted; Date.MinValue gives Null</param>
    Overloads Public Shared Function Quote(ByVal d As Date) As String
        If d = Date.MinValue Then
            Return "Null"
        Else
            ' Uses the same invariant format as FormatDate without stripTime, so both produce
            ' identical literals.
            Return "#" + d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "#"
        End If
    End Function
#End Region

#Region " Access Compact/Repair Functions "
    ''' <summary>
    ''' Has the same signature as CompactAndRepair, so that method can be referenced through this
    ''' delegate type.
    ''' </summary>
    Public Delegate Function CompactAndRepairDelegate(ByVal mdbToCompact As String) As Exception

    ''' <summary>
    ''' Reports failure by returning the exception instead of throwing; Nothing means success or,
    ''' for an ".accdb" file, that nothing was done. If the file is in use, the rename fails and
    ''' that exception is returned.
    ''' </summary>
    Public Shared Function CompactAndRepair(ByVal mdbToCompact As String) As Exception
        Dim retVal As Exception = Nothing
        ' "{0}" is filled once with the source path and once with the temporary path, giving the
        ' two connection strings CompactDatabase takes.
        Dim connect As String = "Data Source='{0}';"
        If Path.GetExtension(mdbToCompact) = ".accdb" Then
            connect += "Provider=Microsoft.ACE.OLEDB.12.0;"
        Else
            connect += "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Engine Type=5;"
        End If

        Dim dbe As Object = Nothing
        Try
            '' Create a random temp file name
            Dim TempMdbFile As String = Path.GetTempFileName()
            ' GetTempFileName creates an empty file; deleting it leaves a unique, unused name for
            ' the compacted copy.
            File.Delete(TempMdbFile)

            If Path.GetExtension(mdbToCompact) = ".accdb" Then
                '' JET is no longer used with Access 2007.
                Return retVal
            End If

            '' Jet Compact DB
            Dim args() As Object = New Object() {String.Format(connect, mdbToCompact), String.Format(connect, TempMdbFile)}
            ' Late-bound COM: the JRO engine is created from its ProgID, and CompactDatabase is
            ' invoked by reflection with the source and destination strings.
            dbe = Activator.CreateInstance(Type.GetTypeFromProgID("JRO.JetEngine"))
            dbe.GetType().InvokeMember("CompactDatabase", Reflection.BindingFlags.InvokeMethod, Nothing, dbe, args)
            ' Swaps the files: the original becomes "name.jro", the compacted copy takes its name,
            ' then the backup is deleted; if the second move fails, the original stays under the
            ' ".jro" name.
            File.Move(mdbToCompact, mdbToCompact + ".jro")
            File.Move(TempMdbFile, mdbToCompact)
            File.Delete(mdbToCompact + ".jro")
        Catch exp As Exception
            retVal = exp
        Finally
            If Not dbe Is Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(dbe)
            End If
            dbe = Nothing
        End Try

        Return retVal
    End Function
#End Region


    ''' <summary>
    ''' One lock-file entry: the machine and user names read from a 64-byte record.
    ''' </summary>
    Public Structure ConnectedUser
        Public Machine As String
        Public User As String
    End Structure
    ''' <summary>
    ''' Looks for a ".ldb" lock file beside the database, then ".laccdb", and returns an empty list
    ''' when the database or both lock files are missing.
    ''' </summary>
    Public Shared Function GetConnectedUsers(ByVal pathToDb As String, Optional ByVal includeCurrentMachine As Boolean = True) As System.Collections.Generic.List(Of ConnectedUser)
        Dim ret As New Generic.List(Of ConnectedUser)

        If Not IO.File.Exists(pathToDb) Then Return ret
        Dim basePath As String = IO.Path.GetDirectoryName(pathToDb) & System.IO.Path.DirectorySeparatorChar & IO.Path.GetFileNameWithoutExtension(pathToDb)
        Dim LockFile As String = basePath & ".ldb"
        If Not IO.File.Exists(LockFile) Then
            LockFile = basePath & ".laccdb"
        End If

        If Not IO.File.Exists(LockFile) Then Return ret

        Dim fs As FileStream = Nothing
        Dim br As BinaryReader = Nothing
        Try
            ' FileShare.ReadWrite lets the file be read while the database engine holds it open
            ' for writing.
            fs = New FileStream(LockFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            br = New BinaryReader(fs, Text.Encoding.ASCII)

            ' The array has 65 slots, but each read fills at most 64 bytes, one record: bytes 0 to
            ' 31 are the machine name and the rest the user name. A final shorter read is still
            ' parsed.
            Dim buffer(64) As Byte
            Dim cnt As Integer = br.Read(buffer, 0, 64)
            While cnt > 0
                Dim machine As String = ""
                Dim user As String = ""

                For i As Integer = 0 To cnt - 1 Step 1
                    ' Zero padding is left out of both names.
                    If buffer(i) <> 0 Then
                        ' Example: a record of "PC1" plus zero bytes in the first half and "user1"
                        ' plus zero bytes in the second gives Machine "PC1" and User "user1".
                        If i < 32 Then
                            machine += Convert.ToChar(buffer(i))
                        Else
                            user += Convert.ToChar(buffer(i))
                        End If
                    End If
                Next

                machine = machine.Trim()

                ' The comparison ignores case; with includeCurrentMachine False, entries whose
                ' machine matches Environment.MachineName are dropped.
                If includeCurrentMachine OrElse machine.ToLower <> Environment.MachineName.ToLower Then
                    user = user.Trim()
                    ' Records blank in both names, such as zero-filled slots, are not added.
                    If machine.Length > 0 OrElse user.Length > 0 Then
                        Dim cu As New ConnectedUser
                        cu.Machine = machine
                        cu.User = user
                        ret.Add(cu)
                    End If
                End If

                cnt = br.Read(buffer, 0, 64)
            End While
        Finally
            If Not br Is Nothing Then br.Close()
            If Not fs Is Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        End Try

        Return ret
    End Function

#End Region

#Region " IDisposable "
    ''' <summary>
    ''' Closes the connection through Dispose(True), suppresses finalization, then lets the base
    ''' class release its own resources.
    ''' </summary>
    Public Overloads Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
        MyBase.Dispose()
    End Sub
    Public Overloads Sub Dispose(ByVal disposeManaged As Boolean)
        If Not Me.disposed Then
            If (disposeManaged) AndAlso _
                Not IsNothing(m_oConn) Then
                Try
                    ' The Finally disposes the connection even if closing it throws.
                    m_oConn.Close()

                Finally
                    m_oConn.Dispose()
                End Try
            End If
        End If
    End Sub

#End Region

End Class
