Imports fenvibex.DataTools
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Generates Visual Basic source for a data-access class from one SQL Server table's
''' INFORMATION_SCHEMA metadata, and optionally a matching collection class, writing the text to a
''' file. The fields hold the naming and output settings, plus scratch values that GetColSchema
''' fills for the column currently being emitted.
''' </summary>
Public Class cClassBuilder
    ''' <summary>
    ''' Used only for the schema queries made while generating. The generated classes receive their
    ''' own CDataClientBase at run time.
    ''' </summary>
    Private m_oDataClient As CDataClient
    ''' <summary>
    ''' Target file for the generated source. StreamWriter overwrites it on each build rather than
    ''' appending.
    ''' </summary>
    Private m_sPath As String
    Private m_sClassName As String
    ''' <summary>
    ''' Name of the optional collection class, with the "cCol" prefix already applied.
    ''' </summary>
    Private m_sColClassName As String

    ''' <summary>
    ''' These three are scratch values shared across every column loop. GetColSchema must be called
    ''' for the current row before they are read, and two builds running at once on the same
    ''' instance would overwrite each other's values.
    ''' </summary>
    Private privateName As String
    Private dataType As String
    Private sColName As String

    ''' <summary>
    ''' For example, _sClassName "Customer" with no collection name gives "cCustomer" and
    ''' "cColCustomer", while passing "Customers" gives "cColCustomers". Comparing a String with
    ''' Nothing treats Nothing as empty, so an empty collection name also falls back to the class
    ''' name.
    ''' </summary>
    Public Sub New(ByRef _oDataclient As CDataClient, ByVal _sPath As String, ByVal _sClassName As String, Optional ByVal _sCollectionName As String = Nothing)
        m_oDataClient = _oDataclient
        m_sPath = _sPath
        m_sClassName = "c" & _sClassName
        m_sColClassName = "cCol" & IIf(_sCollectionName <> Nothing, _sCollectionName, _sClassName)
    End Sub

    ''' <summary>
    ''' Looks up the primary key, checks for an rNew column, then writes the class region by region.
    ''' The same ordered column query is re-run for each section because a data reader can be read
    ''' only once, forward.
    ''' </summary>
    Public Sub BuildClassFromTable(ByVal _sTableName As String, Optional ByVal _bCreateCollectionClass As Boolean = True)
        Dim SQL As String, oDr As SqlDataReader, bIsReplicable As Boolean = False, sPKColName As String

        ' Single quotes in the table name are doubled so the name can sit inside the SQL literal.
        ' The subquery picks the PRIMARY KEY constraint for the table, and the outer query returns
        ' that constraint's key columns.
        SQL = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE" & _
            " WHERE CONSTRAINT_NAME = (SELECT CONSTRAINT_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS" & _
            " WHERE TABLE_NAME = '" & Replace(_sTableName, "'", "''") & "'" & _
            " AND CONSTRAINT_TYPE = 'PRIMARY KEY')"

        sPKColName = m_oDataClient.ExecuteScalar(SQL)
        ' This check runs before the output file is opened. A table without a primary key
        ' therefore throws and leaves any existing file untouched.
        If IsDBNull(sPKColName) OrElse sPKColName = Nothing OrElse sPKColName = String.Empty Then
            Throw New Exception("Primary key field not found for table " & _sTableName & "." & Environment.NewLine & "A primary key is required for the class builder.")
        End If

        ' The presence of a column named rNew marks the table as replicable. That adds a replica
        ' flag field and an extra constructor argument, and makes Add and Update set the rNew and
        ' rChange properties.
        SQL = "SELECT COUNT(COLUMN_NAME) AS IsReplicable" & _
            " FROM INFORMATION_SCHEMA.Columns" & _
            " WHERE TABLE_NAME = '" & Replace(_sTableName, "'", "''") & "'" & _
            " AND COLUMN_NAME = 'rNew'"

        If CInt(m_oDataClient.ExecuteScalar(SQL)) > 0 Then bIsReplicable = True

        ' The file is opened only after both schema queries succeed. The Finally block at the end
        ' closes it even when generation fails, which leaves a partially written file.
        Dim tw As TextWriter = New StreamWriter(m_sPath)
        Try

        'Generate header info (class definition)...
        tw.WriteLine("Imports fenvibex.DataTools")
        tw.WriteLine("")
        tw.WriteLine("Public Class " & m_sClassName & " : Implements IDatabaseObject")

        'Implement IObject interface...
        tw.WriteLine("")
        tw.WriteLine("#Region "" IObject Implementation """)

        ' UniqueIdentifier is routed through the generated primary-key property, so it returns
        ' whatever type that column maps to.
        tw.WriteLine("" & vbTab & "Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier")
        tw.WriteLine("" & vbTab & vbTab & "Get")
        tw.WriteLine("" & vbTab & vbTab & vbTab & "Return Me." & sPKColName)
        tw.WriteLine("" & vbTab & vbTab & "End Get")
        tw.WriteLine("" & vbTab & "End Property")

        ' The generated ReLoad copies the key into a local before calling Clear, because Clear
        ' resets the key field to Nothing. An Integer key of 0 equals Nothing, so an unsaved
        ' object skips the reload.
        tw.WriteLine("" & vbTab & "Public Sub ReLoad() Implements IDatabaseObject.ReLoad")
        tw.WriteLine("" & vbTab & vbTab & "If " & sPKColName & " <> Nothing Then")
        tw.WriteLine("" & vbTab & vbTab & vbTab & "Dim id As Integer = " & sPKColName)
        tw.WriteLine("" & vbTab & vbTab & vbTab & "Me.Clear()")
        tw.WriteLine("" & vbTab & vbTab & vbTab & "Me.Load(id)")
        tw.WriteLine("" & vbTab & vbTab & "End If")
        tw.WriteLine("" & vbTab & "End Sub")

        ' The hash comes from ToString, which lists every column value. Load, Add and Update store
        ' this hash as the snapshot that Update's concurrency check compares against.
        tw.WriteLine("" & vbTab & "Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode")
        tw.WriteLine("" & vbTab & vbTab & "Return Me.ToString().GetHashCode()")
        tw.WriteLine("" & vbTab & "End Function")

        tw.WriteLine("#End Region")

        'Define working variables for member data, the object data client and update hash...
        tw.WriteLine("")
        tw.WriteLine("#Region "" Member Variables """)
        tw.WriteLine("")
        ' Holds the ToString hash captured at the last Load, Add or Update. Clear sets it back to
        ' Nothing, which is 0 for an Integer.
        tw.WriteLine("" & vbTab & "Private m_OriginalHashCode As Integer = Nothing")
        tw.WriteLine("")

        ' This query text is kept in SQL and re-run by every later column loop. ORDER BY
        ' ORDINAL_POSITION keeps fields, properties, Load lines, ToString lines and the INSERT
        ' column and value lists in the same column order; the INSERT relies on that because its
        ' column list and value list come from two separate passes.
        SQL = "SELECT * " & _
            " FROM INFORMATION_SCHEMA.Columns" & _
            " WHERE TABLE_NAME = '" & Replace(_sTableName, "'", "''") & "'" & _
            " ORDER BY ORDINAL_POSITION ASC"

        oDr = m_oDataClient.ExecuteReader(SQL)
        Do While oDr.Read
            GetColSchema(oDr("COLUMN_NAME"), oDr("DATA_TYPE"))
            ' String fields start as "" and all other fields as Nothing. For example, an nvarchar
            ' column Name produces the line `Private m_sName As String = ""`.
            If dataType = "String" Then
                tw.WriteLine("" & vbTab & "Private " & privateName & " As " & dataType & " = """"")
            Else
                tw.WriteLine("" & vbTab & "Private " & privateName & " As " & dataType & " = Nothing")
            End If
        Loop
        oDr.Close()
        oDr = Nothing
        tw.WriteLine("")
        If bIsReplicable Then
            tw.WriteLine("" & vbTab & "Private m_bIsReplica As Boolean = False")
            tw.WriteLine("")
        End If

        ' Now we need to generate the event declarations...
        oDr = m_oDataClient.ExecuteReader(SQL)
        Do While oDr.Read
            If oDr("COLUMN_NAME") <> sPKColName Then
                tw.WriteLine("" & vbTab & "Public Event " & oDr("COLUMN_NAME") & "Changed As EventHandler")
            End If
        Loop
        oDr.Close()
        oDr = Nothing
        tw.WriteLine("")

        tw.WriteLine("" & vbTab & "Private m_oDataClient As CDataClientBase")
        tw.WriteLine("" & vbTab & "Private m_UpdateHash As Hashtable")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab & "Private m_bIsNew As Boolean")
        tw.WriteLine("#End Region")
        tw.WriteLine("")

        'Generate properties for all member data
        tw.WriteLine("#Region "" Public Properties """)
        oDr = m_oDataClient.ExecuteReader(SQL)

        Do While oDr.Read
            GetColSchema(oDr("COLUMN_NAME"), oDr("DATA_TYPE"))
            ' The key gets only a getter. The generated Load therefore assigns the key's private
            ' field directly, while Add fills it from the value returned by the insert.
            If oDr("COLUMN_NAME") = sPKColName Then ' Do not expose a set method for the pk
                tw.WriteLine("" & vbTab & "Public ReadOnly Property " & sColName & "() As " & dataType)
                tw.WriteLine("" & vbTab + vbTab + "Get")
                tw.WriteLine("" & vbTab + vbTab + vbTab + "Return " & privateName)
                tw.WriteLine("" & vbTab + vbTab + "End Get")
                tw.WriteLine("" & vbTab + "End Property")
            Else
                ' The generated setter acts only when the value differs. It stores the new value
                ' in m_UpdateHash under the column name, replacing any earlier entry, so setting
                ' Name to "B" and then to "C" leaves the single entry ("Name", "C"). The key is
                ' sColName, so it is bracketed for "at" or "date", and Update copies that key
                ' directly into its SET list.
                tw.WriteLine("" & vbTab & "Public Property " & sColName & "() As " & dataType)
                tw.WriteLine("" & vbTab + vbTab + "Get")
                tw.WriteLine("" & vbTab + vbTab + vbTab + "Return " & privateName)
                tw.WriteLine("" & vbTab + vbTab + "End Get")
                tw.WriteLine("" & vbTab + vbTab + "Set(ByVal Value As " & dataType & ")")
                tw.WriteLine("" & vbTab + vbTab + vbTab + "If " & privateName & " <> Value Then")
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + privateName & " = Value")
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "If m_UpdateHash.ContainsKey(" & Chr(34) & sColName & Chr(34) & ") Then")
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "m_UpdateHash(" & Chr(34) & sColName & Chr(34) & ") = " & privateName)
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Else")
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "m_UpdateHash.Add(" & Chr(34) & sColName & Chr(34) & ", " & privateName & ")")
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "End If")
                ' The event name uses the raw column name, matching the declarations written
                ' above, even where sColName is bracketed.
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "RaiseEvent " & oDr("COLUMN_NAME") & "Changed(Me, New EventArgs)")
                tw.WriteLine("" & vbTab + vbTab + vbTab + "End If")
                tw.WriteLine("" & vbTab + vbTab + "End Set")
                tw.WriteLine("" & vbTab + "End Property")
            End If
        Loop
        oDr.Close()
        oDr = Nothing

        'Generate HasChanges and IsNew properties

        tw.WriteLine("")
        tw.WriteLine("" & vbTab & "Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew")
        tw.WriteLine("" & vbTab + vbTab + "Get")
        tw.WriteLine("" & vbTab + vbTab + "Return m_bIsNew")
        tw.WriteLine("" & vbTab + vbTab + "End Get")
        tw.WriteLine("" & vbTab + "End Property")

        tw.WriteLine("")
        ' The generated getter returns the entry count, which VB converts to Boolean: 0 becomes
        ' False and any other count becomes True.
        tw.WriteLine("" & vbTab & "Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges")
        tw.WriteLine("" & vbTab + vbTab + "Get")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "Return m_UpdateHash.Count")
        tw.WriteLine("" & vbTab + vbTab + "End Get")
        tw.WriteLine("" & vbTab + "End Property")
        tw.WriteLine("#End Region")

        'generate the class constructor
        tw.WriteLine("")
        ' The generated constructor marks the object as new. Only a successful Load, Add or Update
        ' sets m_bIsNew back to False.
        If bIsReplicable Then
            tw.WriteLine("" & vbTab & "Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)")
        Else
            tw.WriteLine("" & vbTab & "Public Sub New(ByRef _oDataClient As CDataClientBase)")
        End If
        tw.WriteLine("" & vbTab & vbTab & "m_oDataClient = _oDataClient")
        tw.WriteLine("" & vbTab & vbTab & "m_UpdateHash = New Hashtable")
        If bIsReplicable Then
            tw.WriteLine("" & vbTab & vbTab & "m_bIsReplica = _bIsReplica")
        End If
        tw.WriteLine("" & vbTab & vbTab & "m_bIsNew = True")
        tw.WriteLine("" & vbTab & "End Sub")

        'Generate methods(Load, ToString, Clear, Update, Delete, Save)
        tw.WriteLine("")
        ' The generated Load takes an Integer id whatever the key column's SQL type is. It calls
        ' Clear first so columns that are DBNull keep their reset defaults instead of values from
        ' a previous load.
        tw.WriteLine("" & vbTab & "Public Function Load(ByVal _" & sPKColName & " As Integer) As Boolean Implements IDatabaseObject.Load")
        tw.WriteLine("" & vbTab + vbTab + "Dim bRet As Boolean = False, SQL As String, oDr As IDataReader = Nothing")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "Try")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "Me.Clear()")
        tw.WriteLine("")
        ' The id is appended to the generated SELECT as text, and the table name is wrapped in
        ' square brackets.
        tw.WriteLine("" & vbTab + vbTab + vbTab + "SQL = " & Chr(34) & "SELECT * FROM [" & _sTableName & "] WHERE " & sPKColName & " = " & Chr(34) & " & _" & sPKColName)
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "oDr = m_oDataClient.ExecuteReader(SQL)")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "If oDr.Read Then")

        ' Writes one guarded assignment per column, inside the generated If oDr.Read block.
        oDr = m_oDataClient.ExecuteReader(SQL)
        Do While oDr.Read
            GetColSchema(oDr("COLUMN_NAME"), oDr("DATA_TYPE"))
            If oDr("COLUMN_NAME") = sPKColName Then
                ' The key has no setter, so the private field is assigned directly.
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "If Not IsDBNull(oDr(" & Chr(34) & oDr("COLUMN_NAME") & Chr(34) & ")) Then " & privateName & " = oDr(" & Chr(34) & oDr("COLUMN_NAME") & Chr(34) & ")")
            Else
                ' Non-key values go through the property setters. Those setters fill m_UpdateHash
                ' and raise Changed events during loading.
                tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "If Not IsDBNull(oDr(" & Chr(34) & oDr("COLUMN_NAME") & Chr(34) & ")) Then Me." & oDr("COLUMN_NAME") & " = oDr(" & Chr(34) & oDr("COLUMN_NAME") & Chr(34) & ")")
            End If
        Loop
        oDr.Close()
        oDr = Nothing

        tw.WriteLine("")
        ' The hash is emptied after loading so that values filled in by the setters do not count
        ' as pending changes. The snapshot is taken afterwards so it reflects the loaded row.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "m_UpdateHash.Clear()")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "m_OriginalHashCode = Me.ToString().GetHashCode()")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "m_bIsNew = False")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "bRet = True")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "End If")
        tw.WriteLine("" & vbTab + vbTab + "Catch ex As Exception")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "Throw ex")
        tw.WriteLine("" & vbTab + vbTab + "Finally")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "If Not oDr Is Nothing Then If Not oDr.IsClosed Then oDr.Close()")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "oDr = Nothing")
        tw.WriteLine("" & vbTab + vbTab + "End Try")
        tw.WriteLine("" & vbTab + vbTab + "Return bRet")
        tw.WriteLine("" & vbTab & "End Function")

        tw.WriteLine("")
        ' The generated ToString writes a "GARVADOR.Core::<class>" header and then one "Column:
        ' value" line per column in ordinal order. Any change to a column value changes this
        ' string, and therefore the input to the snapshot hash.
        tw.WriteLine("" & vbTab & "Public Overrides Function ToString() As String Implements IDatabaseObject.ToString")
        tw.WriteLine("" & vbTab + vbTab + "Dim sb As New System.Text.StringBuilder(" & Chr(34) & "GARVADOR.Core::" & m_sClassName & Chr(34) & " & Environment.NewLine)")
        oDr = m_oDataClient.ExecuteReader(SQL)
        Do While oDr.Read
            GetColSchema(oDr("COLUMN_NAME"), oDr("DATA_TYPE"))
            tw.WriteLine("" & vbTab + vbTab + "sb.Append(" & Chr(34) & oDr("COLUMN_NAME") & ": " & Chr(34) & " & Me." & oDr("COLUMN_NAME") & " & Environment.NewLine)")
        Loop
        oDr.Close()
        oDr = Nothing
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "Return sb.ToString()")
        tw.WriteLine("" & vbTab + "End Function")

        tw.WriteLine("")
        ' The generated Clear assigns the private fields directly, so it raises no events and does
        ' not refill m_UpdateHash. It also marks the object as new again.
        tw.WriteLine("" & vbTab & "Public Sub Clear() Implements IDatabaseObject.Clear")
        tw.WriteLine("" & vbTab + vbTab + "If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "m_OriginalHashCode = Nothing")
        tw.WriteLine("")
        oDr = m_oDataClient.ExecuteReader(SQL)
        Do While oDr.Read
            GetColSchema(oDr("COLUMN_NAME"), oDr("DATA_TYPE"))
            ' Resets each field to the same value used in its declaration: "" for strings and
            ' Nothing for everything else.
            If dataType = "String" Then
                tw.WriteLine("" & vbTab + vbTab + "" & privateName & " = """"")
            Else
                tw.WriteLine("" & vbTab + vbTab + "" & privateName & " = Nothing")
            End If
        Loop
        oDr.Close()
        oDr = Nothing
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "m_bIsNew = True")
        tw.WriteLine("" & vbTab & "End Sub")

        tw.WriteLine("")
        ' The generated Update does nothing and returns False when no column has changed. With
        ' CheckForDifferences, it loads a fresh copy by key and compares that copy's ToString hash
        ' with the snapshot. A mismatch means the stored row differs from what was loaded, and
        ' UnderlyingDataHasChangedException is thrown before anything is written.
        tw.WriteLine("" & vbTab & "Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update")
        tw.WriteLine("" & vbTab + vbTab + "Dim bRet As Boolean = False, SQL As String")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "If Me.HasChanges Then")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "If CheckForDifferences Then")
        If bIsReplicable Then
            ' The check copy is built with the same client and replica flag, so it loads through
            ' the same connection.
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Dim chk" & m_sClassName & " As New " & m_sClassName & "(m_oDataClient, m_bIsReplica)")
        Else
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Dim chk" & m_sClassName & " As New " & m_sClassName & "(m_oDataClient)")
        End If
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "chk" & m_sClassName & ".Load(Me." & sPKColName & ")")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "If chk" & m_sClassName & ".GetHashCode() <> m_OriginalHashCode Then")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "Throw New UnderlyingDataHasChangedException()")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "End If")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "End If")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "Try")
        If bIsReplicable Then
            ' Setting rChange goes through its property setter, which adds it to m_UpdateHash.
            ' That happens before the enumerator is created, so rChange becomes part of the SET
            ' list.
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "' If we're connected to a replica and we're not changing a new record, set the rChange flag")
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "If m_bIsReplica AndAlso Not m_brNew Then")
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "Me.rChange = True")
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "End If")
        End If
        tw.WriteLine("")
        ' Only the columns in m_UpdateHash are written. Hashtable order is unspecified, which is
        ' harmless because the order of SET assignments does not matter.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Dim myEnumerator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "SQL = " & Chr(34) & "UPDATE [" & _sTableName & "] SET " & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "While myEnumerator.MoveNext()")
        ' Booleans are tested before the numeric branch and written as 1 or 0. The numeric branch
        ' excludes strings, so a numeric-looking string such as "123" still goes through Quote.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "If TypeOf myEnumerator.Value Is Boolean Then")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "SQL = SQL & myEnumerator.Key & " & Chr(34) & " = " & Chr(34) & " & IIf(CBool(myEnumerator.Value), " & Chr(34) & "1" & Chr(34) & ", " & Chr(34) & "0" & Chr(34) & ") & " & Chr(34) & ", " & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "ElseIf IsNumeric(myEnumerator.Value) AndAlso Not TypeOf myEnumerator.Value Is String Then")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "SQL = SQL & myEnumerator.Key & " & Chr(34) & " = " & Chr(34) & " & myEnumerator.Value & " & Chr(34) & ", " & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "ElseIf TypeOf myEnumerator.Value Is Date Then")
        ' A date equal to Nothing or Date.MinValue is stored as null. Any other date goes through
        ' FormatDate.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "If myEnumerator.Value = Nothing OrElse myEnumerator.Value = Date.MinValue Then")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "SQL = SQL & myEnumerator.Key & " & Chr(34) & " = null, " & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "Else")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "SQL = SQL & myEnumerator.Key & " & Chr(34) & " = " & Chr(34) & " & m_oDataClient.FormatDate(myEnumerator.Value) & " & Chr(34) & ", " & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "End If")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "Else")
        ' An empty string, and an empty value under the key "Notes", is written as null rather
        ' than quoted.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "If (myEnumerator.Key = " & Chr(34) & "Notes" & Chr(34) & " AndAlso myEnumerator.Value = " & Chr(34) & Chr(34) & ") OrElse _")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "(TryCast(myEnumerator.Value, String) = String.Empty) Then")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "SQL = SQL & myEnumerator.Key & " & Chr(34) & " = null, " & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "Else")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "SQL = SQL & myEnumerator.Key & " & Chr(34) & " = " & Chr(34) & " & CDataClientBase.Quote(myEnumerator.Value) & " & Chr(34) & ", " & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + "End If")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + vbTab + "End If")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "End While")
        ' Every fragment ends with ", ", so the last two characters are dropped. For example,
        ' entries Name "B" and Active True give "UPDATE [T] SET Name = <Quote result>, Active = 1"
        ' before the WHERE clause.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "SQL = SQL.Remove(SQL.Length - 2, 2)")
        ' The WHERE clause names the m_i-prefixed key field, which is the prefix GetColSchema
        ' gives int and smallint columns.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "SQL = SQL & " & Chr(34) & " WHERE " & sPKColName & "=" & Chr(34) & " & m_i" & sPKColName)
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "m_oDataClient.ExecuteNonQuery(SQL)")
        ' After the write, pending changes are cleared and the snapshot is refreshed, so a later
        ' Update compares against the state just saved.
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "m_UpdateHash.Clear()")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "m_OriginalHashCode = Me.ToString.GetHashCode()")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "m_bIsNew = False")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "bRet = True")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "Catch ex As Exception")
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Throw ex")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "End Try")
        tw.WriteLine("" & vbTab + vbTab + "End If")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "Return bRet")
        tw.WriteLine("" & vbTab & "End Function")

        tw.WriteLine("")
        ' The generated Delete removes the row by key and marks the object as new, but keeps its
        ' field values. A later Add would therefore insert those same values as a new row.
        tw.WriteLine("" & vbTab & "Public Function Delete() As Boolean Implements IDatabaseObject.Delete")
        tw.WriteLine("" & vbTab + vbTab + "Dim bRet As Boolean = False, SQL As String")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "Try")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "SQL = " & Chr(34) & "DELETE FROM [" & _sTableName & "] WHERE " & sPKColName & " = " & Chr(34) & " & m_i" & sPKColName)
        tw.WriteLine("" & vbTab + vbTab + vbTab + "m_oDataClient.ExecuteNonQuery(SQL)")

        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "m_bIsNew = True")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "bRet = True")
        tw.WriteLine("" & vbTab + vbTab + "Catch ex As Exception")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "Throw ex")
        tw.WriteLine("" & vbTab + vbTab + "End Try")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "Return bRet")
        tw.WriteLine("" & vbTab & "End Function")

        tw.WriteLine("")
        ' The generated Add inserts every non-key column from the private fields, not just the
        ' changed ones. It appends SELECT SCOPE_IDENTITY() so that ExecuteScalar returns a value,
        ' which is then stored in the key field.
        tw.WriteLine("" & vbTab & "Public Function Add() As Boolean Implements IDatabaseObject.Add")
        tw.WriteLine("" & vbTab + vbTab + "Dim bRet As Boolean = False, SQL As String")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "Try")
        ' Setting rNew through its setter happens before the INSERT text is built, so the field
        ' reads True when the values are formatted.
        If bIsReplicable Then
            tw.WriteLine("" & vbTab + vbTab + vbTab + "'If connected to a replica, set rNew flag")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "If m_bIsReplica Then")
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Me.rNew = True")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "End If")
        End If
        tw.WriteLine("")
        ' Write is used here instead of WriteLine so the whole column list lands on one generated
        ' line. For example, columns Id (key), Name and Active give `SQL = "INSERT INTO [T] (Name,
        ' Active, "`.
        tw.Write("" & vbTab + vbTab + vbTab + "SQL = " & Chr(34) & "INSERT INTO [" & _sTableName & "] (")
        oDr = m_oDataClient.ExecuteReader(SQL)
        Do While oDr.Read
            GetColSchema(oDr("COLUMN_NAME"), oDr("DATA_TYPE"))
            If oDr("COLUMN_NAME") <> sPKColName Then
                tw.Write("" & sColName & ", ")
            End If
        Loop
        oDr.Close()
        oDr = Nothing
        tw.Write(Chr(34) & Environment.NewLine)
        ' In the generated code, this strips the trailing ", " from the column list before ")
        ' VALUES (" is appended.
        tw.WriteLine("" & vbTab + vbTab + vbTab + "SQL = SQL.Remove(SQL.Length - 2, 2)")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "SQL = SQL & " & Chr(34) & ") VALUES (" & Chr(34) & " & _")
        ' This second pass must yield the non-key columns in the same order as the first pass so
        ' that each value lines up with its column. Each value becomes one continuation line
        ' ending in `& ", " & _`.
        oDr = m_oDataClient.ExecuteReader(SQL)
        Do While oDr.Read
            If oDr("COLUMN_NAME") <> sPKColName Then
                GetColSchema(oDr("COLUMN_NAME"), oDr("DATA_TYPE"))
                If dataType = "String" Then
                    ' Comparing with Nothing treats an empty string as Nothing, so both empty and
                    ' unset strings are inserted as Null. Unset dates likewise become Null, and
                    ' Booleans always become 1 or 0.
                    tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "IIf(" & privateName & " <> Nothing, CDataClientBase.Quote(" & privateName & ")," & Chr(34) & "Null" & Chr(34) & ") & " & Chr(34) & ", " & Chr(34) & " & _")
                ElseIf dataType = "Date" Then
                    tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "IIf(" & privateName & " <> Nothing, m_oDataClient.FormatDate(" & privateName & ")," & Chr(34) & "Null" & Chr(34) & ") & " & Chr(34) & ", " & Chr(34) & " & _")
                ElseIf dataType = "Boolean" Then
                    tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "IIf(" & privateName & ", " & Chr(34) & "1" & Chr(34) & ", " & Chr(34) & "0" & Chr(34) & ") & " & Chr(34) & ", " & Chr(34) & " & _")
                Else
                    ' For numeric fields, a value of 0 equals Nothing, so zero is inserted as
                    ' Null. Any other value is concatenated as text.
                    tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "IIf(" & privateName & " <> Nothing, " & privateName & ", " & Chr(34) & "Null" & Chr(34) & ") & " & Chr(34) & ", " & Chr(34) & " & _")
                End If
            End If
        Loop
        oDr.Close()
        oDr = Nothing
        ' The empty literal ends the chain of line continuations. The next generated lines then
        ' drop the final ", " and close the VALUES list, so Name "B" and Active True give "(Name,
        ' Active) VALUES (<Quote result>, 1)".
        tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + Chr(34) & Chr(34))
        tw.WriteLine("" & vbTab + vbTab + vbTab + "SQL = SQL.Remove(SQL.Length - 2, 2)")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "SQL = SQL & " & Chr(34) & ")" & Chr(34))
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "SQL = SQL & " & Chr(34) & "; SELECT SCOPE_IDENTITY()" & Chr(34))
        ' The result of the combined INSERT and SELECT is assigned to the m_i-prefixed key field.
        tw.WriteLine("" & vbTab + vbTab + vbTab + "m_i" & sPKColName & " = m_oDataClient.ExecuteScalar(SQL)")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "m_bIsNew = False")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "m_UpdateHash.Clear()")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "m_OriginalHashCode = Me.ToString.GetHashCode()")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "bRet = True")
        tw.WriteLine("" & vbTab + vbTab + "Catch ex As Exception")
        tw.WriteLine("" & vbTab + vbTab + vbTab + "Throw ex")
        tw.WriteLine("" & vbTab + vbTab + "End Try")
        tw.WriteLine("")
        tw.WriteLine("" & vbTab + vbTab + "Return bRet")
        tw.WriteLine("" & vbTab & "End Function")
        tw.WriteLine("")
        tw.WriteLine("End Class")

        'Final (optional) part: generate the collection class...
        If _bCreateCollectionClass Then
            tw.WriteLine("")
            tw.WriteLine("")
            tw.WriteLine("Public Class " & m_sColClassName & " : Inherits CollectionOnDemand(Of " & m_sClassName & ")")

            tw.WriteLine("" & vbTab & "Private m_oDataClient As CDataClientBase")
            If bIsReplicable Then
                tw.WriteLine("" & vbTab & "Private m_bIsReplica As Boolean = False")
            End If
            tw.WriteLine("")

            If bIsReplicable Then
                tw.WriteLine("" & vbTab + "Public Sub New(ByRef _oDataClient As CDataClientBase, ByVal _IsReplica As Boolean)")
                tw.WriteLine("" & vbTab + vbTab + "m_bIsReplica = _IsReplica")
            Else
                tw.WriteLine("" & vbTab + "Public Sub New(ByRef _oDataClient As CDataClientBase)")
            End If
            tw.WriteLine("" & vbTab + vbTab + "m_oDataClient = _oDataClient")
            tw.WriteLine("" & vbTab + "End Sub")
            tw.WriteLine("")
            tw.WriteLine("" & vbTab + "Protected Overrides Function LoadObject(ByVal id As Integer) As " & m_sClassName)
            If bIsReplicable Then
                tw.WriteLine("" & vbTab + vbTab + "Dim obj As New " & m_sClassName & "(m_oDataClient, m_bIsReplica)")
            Else
                tw.WriteLine("" & vbTab + vbTab + "Dim obj As New " & m_sClassName & "(m_oDataClient)")
            End If
            tw.WriteLine("" & vbTab + vbTab + "obj.Load(id)")
            tw.WriteLine("" & vbTab + vbTab + "Return obj")
            tw.WriteLine("" & vbTab + "End Function")
            tw.WriteLine("")
            tw.WriteLine("" & vbTab + "Public Function CollectAll() As Boolean")
            tw.WriteLine("" & vbTab + vbTab + "Dim oSQL As New CBuildSQL")
            ' Selects only the key column, which satisfies Collect's requirement that the key come
            ' first.
            tw.WriteLine("" & vbTab + vbTab + "oSQL.SQL = " & Chr(34) & "SELECT [" & sPKColName & "] FROM [" & _sTableName & "]" & Chr(34))
            tw.WriteLine("" & vbTab + vbTab + "Return Collect(oSQL.SQL)")
            tw.WriteLine("" & vbTab + "End Function")
            tw.WriteLine("")
            tw.WriteLine("" & vbTab + "Private Function Collect(ByVal _SQL As String) As Boolean")
            tw.WriteLine("" & vbTab + vbTab + "'NOTE: this function assumes the (integer) primary key field is specified in the SQL query as the first field returned.")
            tw.WriteLine("" & vbTab + vbTab + "Dim ds As DataSet = New DataSet, oDa As IDataAdapter, oDr As DataTableReader = Nothing")
            tw.WriteLine("" & vbTab + vbTab + "Dim bRet As Boolean = False")
            tw.WriteLine("" & vbTab + vbTab + "Try")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "oDa = m_oDataClient.DataAdapter(_SQL)")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "oDa.Fill(ds)")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "oDa = Nothing")
            tw.WriteLine("")
            ' The check is an exact name match, so a query that returns the key under an alias, or
            ' in a later position, throws.
            tw.WriteLine("" & vbTab + vbTab + vbTab + "If ds.Tables(0).Columns(0).ColumnName <> " & Chr(34) & sPKColName & Chr(34) & " Then")
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Throw New Exception(" & Chr(34) & "In collecting records for a CollectionOnDemand(Of " & m_sClassName & "), the primary key [" & sPKColName & "] must be the first field found in the result set." & Chr(34) & ")")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "End If")
            tw.WriteLine("")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "oDr = ds.Tables(0).CreateDataReader")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "While oDr.Read")
            tw.WriteLine("" & vbTab + vbTab + vbTab + vbTab + "Me.AddID(oDr(0))")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "End While")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "oDr.Close()")
            tw.WriteLine("")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "bRet = True")
            tw.WriteLine("" & vbTab + vbTab + "Catch ex As Exception")
            ' In the generated code, the reader is closed on failure before the exception is
            ' rethrown, and the DataSet is disposed in every case.
            tw.WriteLine("" & vbTab + vbTab + vbTab + "If Not IsNothing(oDr) Then oDr.Close()")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "Throw ex")
            tw.WriteLine("" & vbTab + vbTab + "Finally")
            tw.WriteLine("" & vbTab + vbTab + vbTab + "ds.Dispose()")
            tw.WriteLine("" & vbTab + vbTab + "End Try")
            tw.WriteLine("")
            tw.WriteLine("" & vbTab + vbTab + "Return bRet")
            tw.WriteLine("" & vbTab + "End Function")
            tw.WriteLine("")
            tw.WriteLine("End Class")
        End If

        Finally
            ' Runs even when a query or write throws, so the writer is always closed.
            tw.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Maps a SQL Server DATA_TYPE to a VB type and a field prefix. For example, ("Date",
    ''' "smalldatetime") gives sColName "[Date]", privateName "m_dDate" and dataType "Date".
    ''' </summary>
    Private Sub GetColSchema(ByVal _sColName As String, ByVal _sDataType As String)
        sColName = _sColName
        ' Column names "at" and "date", in any case, are bracketed for use as property names and
        ' in SQL text. privateName is built from the raw name, so it is never bracketed.
        If sColName.ToLower = "at" Or sColName.ToLower = "date" Then
            sColName = "[" & sColName & "]"
        End If

        Select Case _sDataType
            Case "bit"
                privateName = "m_b" & _sColName
                dataType = "Boolean"
            Case "datetime"
                privateName = "m_d" & _sColName
                dataType = "Date"
            ' Decimal, money and real all map to Decimal. They share the "m_d" prefix with the
            ' date types, so the prefix alone does not tell a date from a number.
            Case "decimal"
                privateName = "m_d" & _sColName
                dataType = "Decimal"
            Case "int"
                privateName = "m_i" & _sColName
                dataType = "Integer"
            Case "money"
                privateName = "m_d" & _sColName
                dataType = "Decimal"
            Case "ntext"
                privateName = "m_s" & _sColName
                dataType = "String"
            Case "nvarchar"
                privateName = "m_s" & _sColName
                dataType = "String"
            Case "real"
                privateName = "m_d" & _sColName
                dataType = "Decimal"
            Case "smalldatetime"
                privateName = "m_d" & _sColName
                dataType = "Date"
            Case "smallint"
                privateName = "m_i" & _sColName
                dataType = "Integer"
            Case "text"
                privateName = "m_s" & _sColName
                dataType = "String"
            Case "varchar"
                privateName = "m_s" & _sColName
                dataType = "String"
            ' Any type not listed here, such as bigint or float, becomes Object with an "m_o"
            ' prefix. Such fields start as Nothing, and in Add they take the generic
            ' Nothing-versus-value branch.
            Case Else
                privateName = "m_o" & _sColName
                dataType = "Object"
        End Select

    End Sub
End Class
