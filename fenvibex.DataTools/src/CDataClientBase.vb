' Holds the settings for a database connection, builds a connection string from them, and tracks
' one transaction together with its connection for derived provider classes. Settings come from a
' parsed connection string, from explicit arguments, or from serialized data, and ConnectionString
' turns them back into text. BeginTransaction is left to derived classes. CommitTransaction,
' RollBackTransaction, Dispose and the TransactionIsOpen getter all read and clear the shared
' m_Transaction and m_TransactionConn fields, so whichever one ends the transaction leaves nothing
' for the others. Clone copies the settings through GetObjectData and the serialization
' constructor but never the transaction. Shared helpers quote SQL text, pick distinct rows, and
' map .NET and DbType types to provider types.
Option Explicit On
Imports System
Imports System.Runtime.Serialization

<Serializable()> _
Public MustInherit Class CDataClientBase
    Implements IDisposable
    Implements ISerializable

    ''' <summary>
    ''' Set by the first run of Dispose(Boolean), and checked there to skip any second cleanup.
    ''' </summary>
    Protected m_bDisposed As Boolean = False

    Protected m_sServer As String = ""
    Protected m_sUsername As String = ""
    Protected m_sPassword As String = ""
    Protected m_sDatabase As String = ""

    Protected m_sTrustedConnection As String = ""
    Protected m_sDSN As String = ""
    ''' <summary>
    ''' Starts at 30 and is carried through serialization and Clone. The code shown only stores it,
    ''' so derived classes decide how it reaches a command.
    ''' </summary>
    Protected m_nCmdTimeout As Integer = 30

    Protected m_sProvider As String = ""
    Protected m_sDataSource As String = ""
    Protected m_sExtendedProperties As String = ""

    ''' <summary>
    ''' The transaction and the connection it runs on are held as a pair. Every method here that
    ''' ends a transaction disposes and clears both. The serialization constructor always restores
    ''' both as Nothing, because GetObjectData writes Nothing for both keys.
    ''' </summary>
    Protected m_Transaction As IDbTransaction = Nothing
    Protected m_TransactionConn As IDbConnection = Nothing

#Region "Properties"
    ''' <summary>
    ''' Reading this property has a side effect. When the pair is not usable, it disposes the
    ''' transaction, closes and disposes the connection, and sets both fields to Nothing, ignoring
    ''' any error raised by that cleanup. A False result therefore also means Transaction returns
    ''' Nothing afterwards.
    ''' </summary>
    Public ReadOnly Property TransactionIsOpen() As Boolean
        Get
            Dim _bOpen As Boolean = False

            ' Both fields must be set. A transaction without its tracked connection counts as not
            ' open and is torn down below.
            If Not IsNothing(m_Transaction) And Not IsNothing(m_TransactionConn) Then
                If Not IsNothing(m_Transaction.Connection) Then
                    ' The connection must be neither closed nor broken. A transaction whose
                    ' Connection is Nothing never counts as open.
                    If m_Transaction.Connection.State <> ConnectionState.Closed And m_Transaction.Connection.State <> ConnectionState.Broken Then
                        _bOpen = True
                    End If
                End If
            End If


            If Not _bOpen Then
                ' The Finally clears both fields even when Dispose or Close throws, so the next
                ' read starts from an empty state.
                Try
                    If Not IsNothing(m_Transaction) Then
                        m_Transaction.Dispose()
                    End If
                    If Not IsNothing(m_TransactionConn) Then
                        m_TransactionConn.Close()
                        m_TransactionConn.Dispose()
                    End If
                Catch
                Finally
                    m_Transaction = Nothing
                    m_TransactionConn = Nothing
                End Try
            End If

            Return _bOpen
        End Get
    End Property


    ''' <summary>
    ''' ExtendedProperties, DataSource and Provider are Overridable, but ConnectionString reads the
    ''' backing fields directly. Overriding these properties therefore does not change the string it
    ''' builds.
    ''' </summary>
    Public Overridable Property ExtendedProperties() As String
        Get
            Return m_sExtendedProperties
        End Get
        Set(ByVal Value As String)
            m_sExtendedProperties = Value
        End Set
    End Property


    Public Overridable Property DataSource() As String
        Get
            Return m_sDataSource
        End Get
        Set(ByVal Value As String)
            m_sDataSource = Value
        End Set
    End Property

    Public Overridable Property Provider() As String
        Get
            Return m_sProvider
        End Get
        Set(ByVal Value As String)
            m_sProvider = Value
        End Set
    End Property

    Public Property CommandTimeout() As Integer
        Get
            Return Me.m_nCmdTimeout
        End Get
        Set(ByVal Value As Integer)
            m_nCmdTimeout = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the live transaction so callers can attach it to commands. It is Nothing after a
    ''' commit, a rollback, Dispose, or a False read of TransactionIsOpen.
    ''' </summary>
    Public ReadOnly Property Transaction() As IDbTransaction
        Get
            Return m_Transaction
        End Get
    End Property

    ''' <summary>
    ''' Gives derived classes the connection tied to Transaction, for commands that must run inside
    ''' that transaction.
    ''' </summary>
    Protected ReadOnly Property TransactionConnection() As IDbConnection
        Get
            Return m_TransactionConn
        End Get
    End Property

    Public Property TrustedConnection() As String
        Get
            Return Me.m_sTrustedConnection
        End Get
        Set(ByVal Value As String)
            Me.m_sTrustedConnection = Value
        End Set
    End Property

    Public Property Server() As String
        Get
            Return m_sServer
        End Get
        Set(ByVal Value As String)
            m_sServer = Value
        End Set
    End Property

    Public Property Username() As String
        Get
            Return m_sUsername
        End Get
        Set(ByVal Value As String)
            m_sUsername = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    Public Property Database() As String
        Get
            Return m_sDatabase
        End Get
        Set(ByVal Value As String)
            m_sDatabase = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            Return m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends one key=value pair for each non-empty setting, in a fixed order. Comparing a string
    ''' with Nothing treats "" as Nothing in Visual Basic, so empty settings are left out. Example:
    ''' Server "db1", Database "Sales", Username "u1", Password "p1" and no Provider give
    ''' "Server=db1;Initial Catalog=Sales;User ID=u1;Password=p1;".
    ''' </summary>
    Public Overridable ReadOnly Property ConnectionString() As String
        Get
            Dim _sb As New System.Text.StringBuilder("")

            If m_sServer <> Nothing Then
                _sb.Append("Server=" & m_sServer & ";")
            End If

            If m_sDatabase <> Nothing Then
                _sb.Append("Initial Catalog=" & m_sDatabase & ";")
            End If

            If m_sUsername <> Nothing Then
                _sb.Append("User ID=" & m_sUsername & ";")
            End If

            ' A Provider changes how the password is written. With Provider set, Password "p1" is
            ' written as "Jet OLEDB:Database Password=p1;" instead of "Password=p1;".
            If m_sProvider <> Nothing Then
                _sb.Append("Provider=" & m_sProvider & ";")

                ' password protected access database
                If m_sPassword <> Nothing Then
                    _sb.Append("Jet OLEDB:Database Password=" & m_sPassword & ";")
                End If
            Else
                If m_sPassword <> Nothing Then
                    _sb.Append("Password=" & m_sPassword & ";")
                End If
            End If

            If m_sDSN <> Nothing Then
                _sb.Append("DSN=" & m_sDSN & ";")
            End If

            If m_sTrustedConnection <> Nothing Then
                _sb.Append("Trusted_Connection=" & m_sTrustedConnection & ";")
            End If

            If m_sDataSource <> Nothing Then
                _sb.Append("Data Source=" & m_sDataSource & ";")
            End If

            If m_sExtendedProperties <> Nothing Then
                ' The value is wrapped in double quotes, adding each quote only where it is
                ' missing. A=1;B=2 becomes Extended Properties="A=1;B=2"; and its inner semicolons
                ' stay inside the quoted value.
                If m_sExtendedProperties.Length > 0 Then
                    Dim _extProps As String = m_sExtendedProperties
                    If Not _extProps.StartsWith(Chr(34)) Then _extProps = Chr(34) & _extProps
                    If Not _extProps.EndsWith(Chr(34)) Then _extProps = _extProps & Chr(34)
                    _sb.Append(String.Format("Extended Properties={0};", _extProps))
                End If
            End If

            Return _sb.ToString
        End Get
    End Property
#End Region

#Region " ISerializable "
    ' Deserialize 
    Public Sub New(ByVal info As SerializationInfo, ByVal ctxt As StreamingContext)
        ' Key names must match those written in GetObjectData. ExtendedProperties is read only
        ' when present, so data written without it leaves it empty.
        m_sServer = CStr(info.GetValue("Server", GetType(String)))
        m_sUsername = CStr(info.GetValue("Username", GetType(String)))
        m_sPassword = CStr(info.GetValue("Password", GetType(String)))
        m_sDatabase = CStr(info.GetValue("Database", GetType(String)))
        m_sDSN = CStr(info.GetValue("DSN", GetType(String)))
        m_sTrustedConnection = CStr(info.GetValue("TrustedConnection", GetType(String)))
        m_sProvider = CStr(info.GetValue("Provider", GetType(String)))
        m_sDataSource = CStr(info.GetValue("DataSource", GetType(String)))
        For Each _entry As SerializationEntry In info
            If _entry.Name = "ExtendedProperties" Then m_sExtendedProperties = CStr(_entry.Value)
        Next
        ' GetObjectData always writes Nothing for these two keys. A deserialized or cloned client
        ' therefore never holds a transaction, even when the source had one open.
        m_Transaction = DirectCast(info.GetValue("Transaction", GetType(IDbTransaction)), IDbTransaction)
        m_TransactionConn = DirectCast(info.GetValue("TransactionConn", GetType(IDbConnection)), IDbConnection)
        ' Every key read through GetValue must be present in the data, or deserialization fails
        ' with an exception.
        m_nCmdTimeout = CInt(info.GetValue("CommandTimeout", GetType(Integer)))
    End Sub

    'PARENT DEFAULT CONSTRUCTOR for Shallow and Deep copying
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Keys that are unknown, and empty segments such as the one after a trailing ";", are ignored.
    ''' A key such as Extended Properties is never parsed here, and CommandTimeout stays 30. When a
    ''' key appears twice, the later value wins because each match overwrites the field.
    ''' </summary>
    Public Sub New(ByVal _sConnectionString As String)
        Dim _parts() As String
        Dim _connparams() As String

        ' Each ";"-separated pair is split at the first "=". The key is trimmed and matched
        ' case-insensitively, and the value is kept untrimmed, including any further "=". For "Server=db1;
        ' Database=Sales;uid=u1" this sets Server "db1", Database "Sales" and Username "u1".
        _connparams = Split(_sConnectionString, ";", , CompareMethod.Text)
        For Each _currparam As String In _connparams
            _parts = Split(_currparam, "=", 2)
            ' Only the key is lower-cased and trimmed. " User ID " matches, but "Server= db1"
            ' stores " db1" with its leading space.
            Select Case _parts(0).ToLower.Trim
                Case "server"
                    m_sServer = _parts(1)
                Case "datasource", "data source"
                    m_sDataSource = _parts(1)
                Case "provider"
                    m_sProvider = _parts(1)
                Case "username", "userid", "user id", "user name", "uid"
                    m_sUsername = _parts(1)
                Case "password", "pass", "pwd"
                    m_sPassword = _parts(1)
                Case "initial catalog", "catalog", "database"
                    m_sDatabase = _parts(1)
                Case "dsn"
                    m_sDSN = _parts(1)
                Case "trusted_connection"
                    m_sTrustedConnection = _parts(1)
            End Select

            If UBound(_parts) > 0 Then
                Array.Clear(_parts, 0, 2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Provider, DataSource and ExtendedProperties stay empty here. Optional arguments that are
    ''' left out arrive as Nothing, which ConnectionString treats the same as empty.
    ''' </summary>
    Public Sub New(ByVal _sServer As String, ByVal _sDatabase As String, ByVal _sUsername As String, ByVal _sPassword As String, Optional ByVal _sTrustedConnection As String = Nothing, Optional ByVal _DSN As String = Nothing)
        m_sServer = _sServer
        m_sDatabase = _sDatabase
        m_sUsername = _sUsername
        m_sPassword = _sPassword
        m_sDSN = _DSN
        m_sTrustedConnection = _sTrustedConnection
    End Sub
#End Region

#Region "IDisposable Methods"
    ''' <summary>
    ''' Dispose(True) rolls back any transaction still held rather than committing it. Work not
    ''' committed through CommitTransaction is therefore lost on Dispose.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overloads Sub Dispose(ByVal disposeManaged As Boolean)
        ' Cleanup runs at most once, because m_bDisposed is set on the first call and later calls
        ' do nothing. Dispose(False) only sets m_bDisposed and leaves the transaction and
        ' connection as they are.
        If Not m_bDisposed Then
            If disposeManaged Then
                ' cleanup managed objects by calling their dispose method
                If Not IsNothing(m_Transaction) Then
                    ' Rollback is attempted only while the connection is Open. A closed or broken
                    ' connection goes straight to Dispose.
                    If Not IsNothing(m_Transaction.Connection) AndAlso m_Transaction.Connection.State = ConnectionState.Open Then
                        m_Transaction.Rollback()
                    End If
                    m_Transaction.Dispose()
                    m_Transaction = Nothing
                End If

                ' The connection is closed only after the transaction is handled, so the rollback
                ' above still runs on an open connection.
                If Not IsNothing(m_TransactionConn) Then
                    m_TransactionConn.Close()
                    m_TransactionConn.Dispose()
                    m_TransactionConn = Nothing
                End If
            End If

            ' release unmanaged objects here
            m_bDisposed = True
        End If
    End Sub
#End Region

    '' Serialize 
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal ctxt As StreamingContext) Implements ISerializable.GetObjectData
        ' Writes every setting under the key names the serialization constructor reads. The
        ' transaction and its connection are written as typed Nothing, so those keys exist without
        ' carrying live objects.
        info.AddValue("Server", m_sServer)
        info.AddValue("Username", m_sUsername)
        info.AddValue("Password", m_sPassword)
        info.AddValue("Database", m_sDatabase)
        info.AddValue("DSN", m_sDSN)
        info.AddValue("TrustedConnection", m_sTrustedConnection)
        info.AddValue("Transaction", Nothing, GetType(IDbTransaction))
        info.AddValue("TransactionConn", Nothing, GetType(IDbConnection))
        info.AddValue("CommandTimeout", m_nCmdTimeout)
        info.AddValue("Provider", m_sProvider)
        info.AddValue("DataSource", m_sDataSource)
        info.AddValue("ExtendedProperties", m_sExtendedProperties)
    End Sub

#Region " IDataClient "
    Public Function Open() As Boolean
        Return True
    End Function

    Public Overridable Function Close() As Boolean
        Return True
    End Function

    Public Function IsOpen() As Boolean
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Rolls back, then disposes and clears the transaction, then closes, disposes and clears its
    ''' connection. With nothing open it does no work and still returns True. Any failure is
    ''' rethrown as DataClientTransactionException with the original as its inner exception, so
    ''' False is never returned. If Rollback itself throws, both fields stay set.
    ''' </summary>
    Public Overridable Function RollBackTransaction() As Boolean
        Dim m_bRet As Boolean = False

        Try
            If Not IsNothing(m_Transaction) Then
                m_Transaction.Rollback()
                m_Transaction.Dispose()
                m_Transaction = Nothing
            End If

            If Not IsNothing(m_TransactionConn) Then
                m_TransactionConn.Close()
                m_TransactionConn.Dispose()
                m_TransactionConn = Nothing
            End If
            m_bRet = True
        Catch ex As Exception
            Throw New DataClientTransactionException("Unable to execute Rollback; " & ex.Message, ex)
        End Try
        Return m_bRet
    End Function

    ''' <summary>
    ''' Both fields must be set, or it throws before touching anything. After Commit succeeds, the
    ''' connection is closed and both objects are disposed and cleared. If Commit throws, the fields
    ''' stay set and the error arrives as DataClientTransactionException, so RollBackTransaction can
    ''' still run. On success it returns True.
    ''' </summary>
    Public Function CommitTransaction() As Boolean
        Dim m_bRet As Boolean = False

        If m_Transaction Is Nothing Then
            Throw New DataClientTransactionException("Unable to execute Commit, the Transaction object is not set.")
        End If

        If m_TransactionConn Is Nothing Then
            Throw New DataClientTransactionException("Unable to execute Commit, the Transaction's connection object is not set.")
        End If

        Try
            m_Transaction.Commit()

            m_TransactionConn.Close()
            m_Transaction.Dispose()
            m_Transaction = Nothing
            m_TransactionConn.Dispose()
            m_TransactionConn = Nothing
            m_bRet = True
        Catch ex As Exception
            Throw New DataClientTransactionException("Unable to execute Commit; " & ex.Message, ex)
        End Try
        Return m_bRet
    End Function


    ''' <summary>
    ''' Produces a new instance of the same runtime type through GetObjectData and the serialization
    ''' constructor. Each derived class must therefore be marked Serializable and supply a
    ''' constructor taking SerializationInfo and StreamingContext. Only the state written in
    ''' GetObjectData is copied, so the copy never has a transaction.
    ''' </summary>
    Public Overridable Function Clone() As CDataClientBase
        '----DEEP COPY----
        'Serialize the object and it's data (see .ISerializable above)
        'Then recreate it into a new reference

        Dim m_Stream As New System.IO.MemoryStream()
        Dim m_Formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

        Try
            m_Formatter.Serialize(m_Stream, Me) 'serialize ourselves to memory.
            ' The stream must be rewound to its start, or Deserialize would read from the end of
            ' the data just written.
            m_Stream.Position = 0
            Return DirectCast(m_Formatter.Deserialize(m_Stream), CDataClientBase) 'deserialize data from memory into a new reference and return it
        Catch ex As Exception
            Throw ex
        Finally
            m_Formatter = Nothing
            m_Stream = Nothing
        End Try
    End Function

#Region "Shared Method s"

    ''' <summary>
    ''' Forwards to Microsoft.VisualBasic.IsNumeric unchanged. Shadows lets this Shared member reuse
    ''' that name on the class.
    ''' </summary>
    Public Shared Shadows Function IsNumeric(ByVal expression As Object) As Boolean
        Return Microsoft.VisualBasic.IsNumeric(expression)
    End Function

    ''' <summary>
    ''' Wraps the text in single quotes and doubles each embedded quote, so it's becomes 'it''s'.
    ''' Nothing and "" both give '', because the comparison with Nothing treats them alike.
    ''' </summary>
    Public Shared Function Quote(ByVal str As String) As String
        Dim m_sRet As String
        If str <> Nothing Then
            m_sRet = "'" & str.Replace("'", "''") & "'"
        Else
            m_sRet = "''"
        End If
        Return m_sRet
    End Function


    ''' <summary>
    ''' DBNull becomes the unquoted text NULL, or "" when bNull is False, even when bQuote is True.
    ''' Any other value is returned as it is, or passed through CStr and Quote when bQuote is True,
    ''' so 5 gives '5'. A plain Nothing is not DBNull and takes that second branch: with bQuote it
    ''' gives ''.
    ''' </summary>
    Public Shared Function ManageNull(ByVal aValue As Object, _
     Optional ByVal bQuote As Boolean = False, _
     Optional ByVal bNull As Boolean = True) As Object
        If aValue Is DBNull.Value Then
            If bNull Then
                Return "NULL"
            Else
                Return ""
            End If
        Else
            If bQuote Then
                Return Quote(CStr(aValue))
            Else
                Return aValue
            End If
        End If
    End Function
#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns a new table with one row for each distinct combination of the named fields. The
    ''' table holds only those columns, with their source data types, ordered by the fields.
    ''' </summary>
    Public Shared Function SelectDTDistinct(SourceTable As DataTable, ParamArray FieldNames As String()) As DataTable
        Return SelectDTDistinct(CType(SourceTable, Object), FieldNames)
    End Function


    Public Shared Function SelectDTDistinct(SourceTable As DataView, ParamArray FieldNames As String()) As DataTable
        Return SelectDTDistinct(CType(SourceTable, Object), FieldNames)
    End Function

    ''' <summary>
    ''' Takes Object so one body serves both overloads. Member access on SourceTable is resolved at
    ''' run time, which is why the type check comes first.
    ''' </summary>
    Private Shared Function SelectDTDistinct(SourceTable As Object, ParamArray FieldNames As String()) As DataTable
        If Not (TypeOf SourceTable Is DataView) And Not (TypeOf SourceTable Is DataTable) Then
            Throw New InvalidCastException("SelectDTDistinct is expecting either a DataTable or DataView.")
        End If

        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then
            Throw New ArgumentNullException("FieldNames")
        End If

        ' lastValues holds the key values of the last distinct row kept. It starts as all Nothing,
        ' so the first sorted row never matches it and is always added.
        Dim lastValues As Object() = New Object(FieldNames.Length - 1) {}
        Dim newTable As New DataTable()

        For Each field As String In FieldNames
            If (TypeOf SourceTable Is DataView) Then
                newTable.Columns.Add(field, SourceTable.Table.Columns(field).DataType)
            Else
                newTable.Columns.Add(field, SourceTable.Columns(field).DataType)
            End If
        Next

        ' Sorts on the fields, then compares each row only with the last distinct row kept, so
        ' equal rows must be adjacent. Example: rows (A,1),(B,2),(A,1),(A,3) sort to
        ' (A,1),(A,1),(A,3),(B,2) and yield (A,1),(A,3),(B,2).
        If (TypeOf SourceTable Is DataView) Then
            ' This replaces the Sort of the caller's DataView, and the view stays sorted this way
            ' after the call returns.
            SourceTable.Sort = String.Join(", ", FieldNames)

            For i As Integer = 0 To SourceTable.Count - 1
                Dim currentRow As DataRowView = DirectCast(SourceTable.Item(i), DataRowView)

                If Not fieldValuesAreEqual(lastValues, currentRow, FieldNames) Then
                    newTable.Rows.Add(createRowClone(currentRow, newTable.NewRow(), FieldNames))

                    setLastValues(lastValues, currentRow, FieldNames)
                End If
            Next
        Else
            ' Select with an empty filter returns the current rows in the requested order, without
            ' changing the table itself.
            For Each currentRow As DataRow In SourceTable.[Select]("", String.Join(", ", FieldNames))
                If Not fieldValuesAreEqual(lastValues, currentRow, FieldNames) Then
                    newTable.Rows.Add(createRowClone(currentRow, newTable.NewRow(), FieldNames))

                    setLastValues(lastValues, currentRow, FieldNames)
                End If
            Next
        End If

        Return newTable
    End Function

    ''' <summary>
    ''' Returns False as soon as one stored value is Nothing or differs from the row. Comparison
    ''' uses Object.Equals on the boxed values, so DBNull equals DBNull and rows that are null in
    ''' the same field count as equal.
    ''' </summary>
    Private Shared Function fieldValuesAreEqual(lastValues As Object(), currentRow As Object, fieldNames As String()) As Boolean
        Dim areEqual As Boolean = True

        If Not (TypeOf currentRow Is DataRow) And Not (TypeOf currentRow Is DataRowView) Then
            Throw New InvalidCastException("sourceRow must be either a DataRow or DataRowView.")
        End If

        For i As Integer = 0 To fieldNames.Length - 1
            If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(fieldNames(i))) Then
                areEqual = False
                Exit For
            End If
        Next

        Return areEqual
    End Function

    ''' <summary>
    ''' Copies only the named fields into newRow. The caller created newRow from the result table
    ''' and still has to add it.
    ''' </summary>
    Private Shared Function createRowClone(sourceRow As Object, newRow As DataRow, fieldNames As String()) As DataRow
        If Not (TypeOf sourceRow Is DataRow) And Not (TypeOf sourceRow Is DataRowView) Then
            Throw New InvalidCastException("sourceRow must be either a DataRow or DataRowView.")
        End If

        For Each field As String In fieldNames
            newRow(field) = sourceRow(field)
        Next

        Return newRow
    End Function

    ''' <summary>
    ''' Stores the current row's values as the new baseline for fieldValuesAreEqual, in the same
    ''' order as fieldNames.
    ''' </summary>
    Private Shared Sub setLastValues(lastValues As Object(), sourceRow As Object, fieldNames As String())
        If Not (TypeOf sourceRow Is DataRow) And Not (TypeOf sourceRow Is DataRowView) Then
            Throw New InvalidCastException("sourceRow must be either a DataRow or DataRowView.")
        End If

        For i As Integer = 0 To fieldNames.Length - 1
            lastValues(i) = sourceRow(fieldNames(i))
        Next
    End Sub

    ''' <summary>
    ''' Any type not listed, String and Byte included, falls back to VarChar. A Nothing argument
    ''' throws on type.Equals.
    ''' </summary>
    Public Shared Function GetOleDbType(ByVal type As Type) As System.Data.OleDb.OleDbType
        Dim _oft As System.Data.OleDb.OleDbType = System.Data.OleDb.OleDbType.VarChar

        If type.Equals(GetType(Integer)) Then
            _oft = System.Data.OleDb.OleDbType.Integer
        ElseIf type.Equals(GetType(Short)) Then
            _oft = System.Data.OleDb.OleDbType.SmallInt
        ElseIf type.Equals(GetType(Long)) Then
            _oft = System.Data.OleDb.OleDbType.BigInt
        ElseIf type.Equals(GetType(Double)) Then
            _oft = System.Data.OleDb.OleDbType.Double
        ElseIf type.Equals(GetType(DateTime)) Then
            _oft = System.Data.OleDb.OleDbType.Date
        ElseIf type.Equals(GetType(Decimal)) Then
            _oft = System.Data.OleDb.OleDbType.Decimal
        ElseIf type.Equals(GetType(Boolean)) Then
            _oft = System.Data.OleDb.OleDbType.Boolean
        End If

        Return _oft
    End Function

    ''' <summary>
    ''' A DbType with no Case, such as Xml or DateTime2, leaves the variable at its default zero
    ''' value, which is OleDbType.Empty.
    ''' </summary>
    Protected Function GetOleDbType(ByVal _DbType As DbType) As System.Data.OleDb.OleDbType
        Dim olednbtype As System.Data.OleDb.OleDbType
        Select Case _DbType
            Case DbType.AnsiString
                olednbtype = System.Data.OleDb.OleDbType.VarChar

            Case DbType.AnsiStringFixedLength
                olednbtype = OleDb.OleDbType.Char

            Case DbType.Binary
                olednbtype = OleDb.OleDbType.VarBinary

            Case DbType.Boolean
                olednbtype = OleDb.OleDbType.Boolean

            Case DbType.Byte
                olednbtype = OleDb.OleDbType.UnsignedTinyInt

            Case DbType.Currency
                olednbtype = OleDb.OleDbType.Currency

            Case DbType.Date
                olednbtype = OleDb.OleDbType.DBDate

            Case DbType.DateTime
                olednbtype = OleDb.OleDbType.DBTimeStamp

            Case DbType.Decimal
                olednbtype = OleDb.OleDbType.Decimal

            Case DbType.Double
                olednbtype = OleDb.OleDbType.Double

            Case DbType.Guid
                olednbtype = OleDb.OleDbType.Guid

            Case DbType.Int16
                olednbtype = OleDb.OleDbType.SmallInt

            Case DbType.Int32
                olednbtype = OleDb.OleDbType.Integer

            Case DbType.Int64
                olednbtype = OleDb.OleDbType.BigInt

            Case DbType.Object
                olednbtype = OleDb.OleDbType.Variant

            Case DbType.SByte
                olednbtype = OleDb.OleDbType.TinyInt

            Case DbType.Single
                olednbtype = OleDb.OleDbType.Single

            Case DbType.String
                olednbtype = OleDb.OleDbType.VarWChar

            Case DbType.StringFixedLength
                olednbtype = OleDb.OleDbType.WChar

            Case DbType.Time
                olednbtype = OleDb.OleDbType.DBTime

            Case DbType.UInt16
                olednbtype = OleDb.OleDbType.UnsignedSmallInt

            Case DbType.UInt32
                olednbtype = OleDb.OleDbType.UnsignedInt

            Case DbType.UInt64
                olednbtype = OleDb.OleDbType.UnsignedBigInt

            Case DbType.VarNumeric
                olednbtype = OleDb.OleDbType.VarNumeric

        End Select

        Return olednbtype
    End Function

    ''' <summary>
    ''' DbTypes mapped here to an ArgumentOutOfRangeException throw instead of returning. A DbType
    ''' with no Case at all, such as Xml, reaches Case Else and returns sqltype's default zero
    ''' value.
    ''' </summary>
    Protected Function GetSqlDbType(ByVal _DbType As DbType) As SqlDbType
        Dim sqltype As SqlDbType
        Select Case _DbType
            Case DbType.AnsiString
                sqltype = SqlDbType.VarChar
            Case DbType.AnsiStringFixedLength
                sqltype = SqlDbType.Char
                Exit Select
            Case DbType.Binary
                sqltype = SqlDbType.VarBinary
                Exit Select
            Case DbType.Boolean
                sqltype = SqlDbType.Bit
                Exit Select
            Case DbType.Byte
                sqltype = SqlDbType.TinyInt
                Exit Select
            Case DbType.Currency
                sqltype = SqlDbType.Money
                Exit Select
            Case DbType.Date
                Throw New ArgumentOutOfRangeException("Converting from DbType.Date to a SqlDbType is not supported.  Try using DbType.DateTime.")
            Case DbType.DateTime
                sqltype = SqlDbType.DateTime
                Exit Select
            Case DbType.Decimal
                sqltype = SqlDbType.Decimal
                Exit Select
            Case DbType.Double
                sqltype = SqlDbType.Float
                Exit Select
            Case DbType.Guid
                sqltype = SqlDbType.UniqueIdentifier
                Exit Select
            Case DbType.Int16
                sqltype = SqlDbType.SmallInt
                Exit Select
            Case DbType.Int32
                sqltype = SqlDbType.Int
                Exit Select
            Case DbType.Int64
                sqltype = SqlDbType.BigInt
                Exit Select
            Case DbType.Object
                sqltype = SqlDbType.Variant
                Exit Select
            Case DbType.SByte
                Throw New ArgumentOutOfRangeException("Converting from DbType.SByte to a SqlDbType is not supported.  Try using DbType.Byte.")
            Case DbType.Single
                sqltype = SqlDbType.Real
                Exit Select
            Case DbType.String
                sqltype = SqlDbType.NVarChar
                Exit Select
            Case DbType.StringFixedLength
                sqltype = SqlDbType.NChar
                Exit Select
            Case DbType.Time
                Throw New ArgumentOutOfRangeException("Converting from DbType.Date to a SqlDbType is not supported.  Try using DbType.DateTime.")
            Case DbType.UInt16
                Throw New ArgumentOutOfRangeException("Converting from DbType.UInt16 to a SqlDbType is not supported.  Try using a different number type.")
            Case DbType.UInt32
                ' UInt32 reaches 4294967295, above Int's range, so it needs BigInt, as for ODBC.
                sqltype = SqlDbType.BigInt
                Exit Select
            Case DbType.UInt64
                Throw New ArgumentOutOfRangeException("Converting from DbType.UInt64 to a SqlDbType is not supported.  Try using a different number type.")
            Case DbType.VarNumeric
                Throw New ArgumentOutOfRangeException("Converting from DbType.VarNumeric to a SqlDbType is not supported.  Try using a different number type.")
            Case Else

        End Select
        Return sqltype
    End Function

    ''' <summary>
    ''' Unsigned types widen to a larger signed ODBC type: UInt16 to Int, UInt32 to BigInt, and
    ''' UInt64 to Numeric. Currency, Object, SByte and VarNumeric throw. Types with no Case return
    ''' odbcType's default zero value.
    ''' </summary>
    Protected Function GetOdbcDbType(ByVal _DbType As DbType) As System.Data.Odbc.OdbcType
        Dim odbcType As System.Data.Odbc.OdbcType
        Select Case _DbType
            Case DbType.AnsiString
                odbcType = System.Data.Odbc.OdbcType.VarChar
            Case DbType.AnsiStringFixedLength
                odbcType = System.Data.Odbc.OdbcType.Char
                Exit Select
            Case DbType.Binary
                odbcType = System.Data.Odbc.OdbcType.Binary
                Exit Select
            Case DbType.Boolean
                odbcType = System.Data.Odbc.OdbcType.Bit
                Exit Select
            Case DbType.Byte
                odbcType = System.Data.Odbc.OdbcType.TinyInt
                Exit Select
            Case DbType.Currency
                Throw New ArgumentOutOfRangeException("Converting from DbType.Currency to an OdbcType is not supported.")
            Case DbType.Date
                odbcType = System.Data.Odbc.OdbcType.Date
                Exit Select
            Case DbType.DateTime
                odbcType = System.Data.Odbc.OdbcType.DateTime
                Exit Select
            Case DbType.Decimal
                odbcType = System.Data.Odbc.OdbcType.Numeric
                Exit Select
            Case DbType.Double
                odbcType = System.Data.Odbc.OdbcType.Double
                Exit Select
            Case DbType.Guid
                odbcType = System.Data.Odbc.OdbcType.UniqueIdentifier
                Exit Select
            Case DbType.Int16
                odbcType = System.Data.Odbc.OdbcType.SmallInt
                Exit Select
            Case DbType.Int32
                odbcType = System.Data.Odbc.OdbcType.Int
                Exit Select
            Case DbType.Int64
                odbcType = System.Data.Odbc.OdbcType.BigInt
                Exit Select
            Case DbType.Object
                Throw New ArgumentOutOfRangeException("Converting from DbType.Object to an OdbcType is not supported.")
            Case DbType.SByte
                Throw New ArgumentOutOfRangeException("Converting from DbType.SByte to an OdbcType is not supported.")
            Case DbType.Single
                odbcType = System.Data.Odbc.OdbcType.Real
                Exit Select
            Case DbType.String
                odbcType = System.Data.Odbc.OdbcType.NVarChar
                Exit Select
            Case DbType.StringFixedLength
                odbcType = System.Data.Odbc.OdbcType.NChar
                Exit Select
            Case DbType.Time
                odbcType = System.Data.Odbc.OdbcType.Time
                Exit Select
            Case DbType.UInt16
                odbcType = System.Data.Odbc.OdbcType.Int
                Exit Select
            Case DbType.UInt32
                odbcType = System.Data.Odbc.OdbcType.BigInt
                Exit Select
            Case DbType.UInt64
                odbcType = System.Data.Odbc.OdbcType.Numeric
                Exit Select
            Case DbType.VarNumeric
                Throw New ArgumentOutOfRangeException("Converting from DbType.VarNumeric to an OdbcType is not supported.")
            Case Else

        End Select
        Return odbcType
    End Function

#End Region

#Region " Public Abstract Methods "

    ''' <summary>
    ''' These members form the provider-specific part each derived class must supply. NewParameter
    ''' takes a DbType, the same input that GetOleDbType, GetSqlDbType and GetOdbcDbType convert.
    ''' </summary>
    Public MustOverride Function DataAdapter(ByVal _sqlCommandText As String) As System.Data.IDbDataAdapter
    Public MustOverride Function FillTable(ByVal _Sql As String) As System.Data.DataTable
    Public MustOverride Function FillTable(ByVal _oSql As CBuildSQL) As System.Data.DataTable
    Public MustOverride Function NewCommand(ByVal conn As System.Data.IDbConnection) As System.Data.IDbCommand
    Public MustOverride Function NewParameter(ByVal name As String, ByVal datatype As System.Data.DbType, ByVal size As Integer, ByVal srcol As String) As System.Data.IDbDataParameter
    Public MustOverride Function GetConnection() As System.Data.IDbConnection

    Public MustOverride Function FormatDate(ByVal dt As DateTime, Optional ByVal stripTime As Boolean = False) As String
    Public MustOverride Function FormatDate(ByVal dt As String) As String

    Public MustOverride Function IsNullCheck(ByVal fieldName As String, ByVal ReplacementValue As String) As String
    Public MustOverride Function GetSchema() As DataTable
    Public MustOverride Function GetSchema(ByVal collectionName As String) As DataTable
    Public MustOverride Function GetSchema(ByVal collectionName As String, ByVal restrictionValues() As String) As DataTable

#End Region

#Region " Transactions Transactions Transactions "
    ''' <summary>
    ''' CommitTransaction, RollBackTransaction, TransactionIsOpen and Dispose see a transaction only
    ''' through m_Transaction and m_TransactionConn. An implementation must store the opened
    ''' transaction and its connection there for those methods to act on it.
    ''' </summary>
    Public MustOverride Sub BeginTransaction()
    Public MustOverride Sub BeginTransaction(ByVal iso As System.Data.IsolationLevel)
#End Region

#Region " Public Function ExecuteNonQuery(string) "
    Public MustOverride Function ExecuteScalar(ByVal _sSQL As String) As Object

    ''' <summary>
    ''' Runs an INSERT into a table with an identity key and returns the key it gave. The key is
    ''' read in the same batch, so another client's insert is never taken for it.
    ''' </summary>
    Public Overridable Function ExecuteInsert(ByVal _sSQL As String) As Object
        ' The SQL is sent as given with "; SELECT SCOPE_IDENTITY()" appended. "INSERT INTO T (A)
        ' VALUES (1)" becomes "INSERT INTO T (A) VALUES (1); SELECT SCOPE_IDENTITY()", and the
        ' result is whatever the derived ExecuteScalar returns for that batch.
        Return ExecuteScalar(_sSQL & "; SELECT SCOPE_IDENTITY()")
    End Function

    Public MustOverride Function ExecuteNonQuery(ByVal _sSQL As String) As Integer
    Public MustOverride Function ExecuteNonQuery(ByVal _oCommand As System.Data.IDbCommand) As Integer

    Public MustOverride Function ExecuteReader(ByVal _sSQL As String, ByVal _nCommandType As System.Data.CommandType) As IDataReader

    Public MustOverride Function ExecuteReader(ByVal _sSQL As String) As IDataReader
    Public MustOverride Function ExecuteReader(ByVal _oCommand As IDbCommand) As IDataReader

#End Region

End Class
