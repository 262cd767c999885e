' Generates the source of a Visual Basic data class for one database table and writes it to
' "<outputPath>/<className>.vb", with an optional collection class appended. BuildClassFromTable
' reads the table's primary key and column list from INFORMATION_SCHEMA through the injected data
' client, then emits each section in turn: interface members, fields, events, properties,
' constructor, Load, ToString, Clear, Update, Delete and Add. Each column row is turned into a
' field name and a VB type by GetColSchema, and defaultValue supplies the initial value. The
' generated class tracks edits in a hashtable and keeps a hash of its ToString text as a
' concurrency baseline.
Imports System.IO

Public Class ClassBuilder

	''' <summary>
	''' Describes one column for the generator. ColumnName is the name used in emitted SQL and
	''' property declarations, PrivateName is the backing field, and CodeDataType is the VB type
	''' name that the type checks compare against.
	''' </summary>
	Private Structure ColumnInfo
		Public CodeDataType, PrivateName, ColumnName As String
	End Structure

	''' <summary>
	''' Runs the schema queries. The same client type is what the generated class receives in its
	''' constructor.
	''' </summary>
	Private m_DataClient As CDataClientBase
	''' <summary>
	''' Directory that receives the generated file. The directory separator is appended when the
	''' path is built, so it should not end with one.
	''' </summary>
	Private m_OutputPath As String

	Public Sub New(ByRef dc As CDataClientBase, ByVal outputPath As String)
		m_DataClient = dc
		m_OutputPath = outputPath
	End Sub

	''' <summary>
	''' Writes the whole file in one pass. The writer is opened before any table content is emitted,
	''' so a failure partway through must go through the Catch at the end, which removes the partial
	''' file. When createCollectionClass is True, a second class is written after the entity class.
	''' A table with no primary key throws before any file is created.
	''' </summary>
	Public Sub BuildClassFromTable(ByVal tableName As String, ByVal className As String, ByVal createCollectionClass As Boolean)
		Dim sql As String
		' Finds the primary key column by matching the table's PRIMARY KEY constraint name in
		' KEY_COLUMN_USAGE. Single quotes in the table name are doubled, so a name such as O'Brien
		' stays inside the SQL literal.
		sql = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE CONSTRAINT_NAME = (SELECT CONSTRAINT_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS WHERE TABLE_NAME = '" & Replace(tableName, "'", "''") & "' AND CONSTRAINT_TYPE = 'PRIMARY KEY')"
		Dim id As Object = m_DataClient.ExecuteScalar(sql)
		' Rejects a null, DBNull or empty result. The key column name drives the read-only
		' property, the Load parameter, the WHERE clauses and the collection query, so generation
		' cannot continue without it.
		If IsDBNull(id) OrElse id = Nothing OrElse Convert.ToString(id) = String.Empty Then
			Throw New Exception("Primary key field not found for table " & tableName & "." & Environment.NewLine & "A primary key is required for the class builder.")
		End If
		Dim sId As String = Convert.ToString(id)
		' The False argument overwrites any existing file of the same name. ASCII encoding
		' replaces any non-ASCII character in table or column names with a question mark in the
		' output.
		Dim txtWriter As TextWriter = New StreamWriter(m_OutputPath & System.IO.Path.DirectorySeparatorChar & className & ".vb", False, System.Text.Encoding.ASCII)
		Try

		' Class declaration
		txtWriter.WriteLine("Imports System" & Environment.NewLine & "Imports System.Data" & Environment.NewLine & "Imports System.Collections" & Environment.NewLine & "Imports fenvibex.DataTools")
		txtWriter.WriteLine("")
		txtWriter.WriteLine("Public Class " & className & " : Implements IDatabaseObject, IComparable" & Environment.NewLine)

		txtWriter.WriteLine("")
		txtWriter.WriteLine("#Region "" IDatabaseObject Implementation """ & Environment.NewLine)
		' UniqueIdentifier returns the key property, so it is typed Integer whatever the key
		' column's SQL type is.
		txtWriter.WriteLine(vbTab & "Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier")
		txtWriter.WriteLine(vbTab & vbTab & "Get")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Return Me." & sId)
		txtWriter.WriteLine(vbTab & vbTab & "End Get")
		txtWriter.WriteLine(vbTab & "End Property")
		' The generated ReLoad copies the key into a local before calling Clear, because Clear
		' resets the key field that Load needs as its argument.
		txtWriter.WriteLine(vbTab & "Public Sub ReLoad() Implements IDatabaseObject.ReLoad")
		txtWriter.WriteLine(vbTab & vbTab & "If " & sId & " <> Nothing Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Dim __id As Integer = " & sId)
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Me.Clear()")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Me.Load(__id)")
		txtWriter.WriteLine(vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & "End Sub")
		' The hash comes from ToString, which lists every non-image, non-timestamp column, so it changes
		' whenever any loaded value changes. Load, Add and Update store it in
		' m_OriginalHashCode as the baseline for the check in Update.
		txtWriter.WriteLine(vbTab & "Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode")
		txtWriter.WriteLine(vbTab & vbTab & "Return Me.ToString().GetHashCode()")
		txtWriter.WriteLine(vbTab & "End Function")
		txtWriter.WriteLine("#End Region")
		txtWriter.WriteLine("")

		txtWriter.WriteLine("#Region "" IComparable Implementation """ & Environment.NewLine)
		' The generated CompareTo orders objects by the hash of their ToString text, not by key.
		' Two objects with equal field values compare as 0, and any argument of another type
		' throws.
		txtWriter.WriteLine(vbTab & "Public Function CompareTo(ByVal obj as Object) As Integer Implements IComparable.CompareTo")
		txtWriter.WriteLine(vbTab & vbTab & "If TypeOf obj is " & className & " Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Dim tmp As " & className & " = obj")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Return Me.GetHashCode().CompareTo(tmp.GetHashCode())")
		txtWriter.WriteLine(vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & "Throw New Exception(""object is not a " & className & ".""" & ")")
		txtWriter.WriteLine(vbTab & "End Function")

		txtWriter.WriteLine("")
		txtWriter.WriteLine("#End Region")

		txtWriter.WriteLine("")
		txtWriter.WriteLine("#region "" Member Variables """)
		txtWriter.WriteLine("")

		' Stays 0 until Load, Add or a successful Update records the baseline hash that Update's
		' concurrency check compares against.
		txtWriter.WriteLine(vbTab & "Private m_OriginalHashCode as Integer = 0")
		txtWriter.WriteLine("")

		' Ordering by ORDINAL_POSITION keeps fields, properties, ToString lines and the INSERT
		' column list in the table's column order.
		sql = "SELECT *  FROM INFORMATION_SCHEMA.Columns WHERE TABLE_NAME = '" & Replace(tableName, "'", "''") & "' ORDER BY ORDINAL_POSITION ASC"
		Dim oDa As IDataAdapter = m_DataClient.DataAdapter(sql)
		Dim ds As New DataSet()
		oDa.Fill(ds)
		' The table is copied so its rows stay usable after the DataSet that filled it is disposed
		' on the next line.
		Dim dt As DataTable = ds.Tables(0).Copy()
		ds.Dispose()

		' Member variables
		For Each dr As DataRow In dt.Rows
			' Image and timestamp columns get no field. Every later section applies the same
			' filter, so they are never loaded, compared, updated or inserted.
			If dr("DATA_TYPE").ToString() <> "image" AndAlso dr("DATA_TYPE").ToString() <> "timestamp" Then
				Dim colInfo As ColumnInfo = GetColSchema(dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString())
				txtWriter.WriteLine(vbTab & "Private " & colInfo.PrivateName & " As " & colInfo.CodeDataType & " = " & defaultValue(colInfo.CodeDataType))
			End If
		Next

		' events
		txtWriter.WriteLine("")
		' One Changed event is declared for every column except the key. The loop has no type
		' filter, unlike the other loops.
		For Each dr As DataRow In dt.Rows
			If dr("COLUMN_NAME").ToString() <> sId Then
				txtWriter.WriteLine(vbTab & "Public Event " & dr("COLUMN_NAME") & "Changed as EventHandler")
			End If
		Next

		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & "Private m_oDataClient as CDataClientBase")
		txtWriter.WriteLine(vbTab & "Private m_UpdateHash as Hashtable")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & "Private m_bIsNew as Boolean" & Environment.NewLine)

		txtWriter.WriteLine("#End Region")
		txtWriter.WriteLine("")

		' public properties
		txtWriter.WriteLine("#Region "" Public Properties """ & Environment.NewLine)
		For Each dr As DataRow In dt.Rows
			If dr("DATA_TYPE").ToString() <> "image" AndAlso dr("DATA_TYPE").ToString() <> "timestamp" Then
				Dim colInfo As ColumnInfo = GetColSchema(dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString())
				' The key is read-only in the generated class. It is only assigned by Load from
				' the reader and by Add from the returned key.
				If dr("COLUMN_NAME").ToString() = sId Then
					' Readonly primary key
					txtWriter.WriteLine(vbTab & "Public ReadOnly Property " & colInfo.ColumnName & "() As " & colInfo.CodeDataType)
					txtWriter.WriteLine(vbTab & vbTab & "Get")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & "Return " & colInfo.PrivateName)
					txtWriter.WriteLine(vbTab & vbTab & "End Get")
					txtWriter.WriteLine(vbTab & "End Property")
				Else
					' editable
					txtWriter.WriteLine(vbTab & "Public Property " & colInfo.ColumnName & " As " & colInfo.CodeDataType)
					txtWriter.WriteLine(vbTab & vbTab & "Get")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & "Return " & colInfo.PrivateName)
					txtWriter.WriteLine(vbTab & vbTab & "End Get")
					txtWriter.WriteLine(vbTab & vbTab & "Set(ByVal Value As " & colInfo.CodeDataType & ")")
					' The setter only records a change when the value actually differs. Assigning
					' the same value leaves HasChanges False and raises no event.
					txtWriter.WriteLine(vbTab & vbTab & vbTab & "If " & colInfo.PrivateName & " <> Value Then")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & colInfo.PrivateName & " = Value")
					' The hashtable is keyed by ColumnName, which Update uses directly in its SET
					' clause. A column named date is therefore stored under "[Date]"-style
					' bracketed text that is valid SQL. Setting the same property twice overwrites
					' the entry, so only the latest value is sent.
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "If m_UpdateHash.ContainsKey(""" & colInfo.ColumnName & """) Then")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_UpdateHash(""" & colInfo.ColumnName & """) = " & colInfo.PrivateName)
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "Else")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_UpdateHash.Add(""" & colInfo.ColumnName & """, " & colInfo.PrivateName & ")")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "End If")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "RaiseEvent " & dr("COLUMN_NAME") & "Changed(Me, New EventArgs())")
					txtWriter.WriteLine(vbTab & vbTab & vbTab & "End If")
					txtWriter.WriteLine(vbTab & vbTab & "End Set")
					txtWriter.WriteLine(vbTab & "End Property")
					txtWriter.WriteLine("")
				End If
			End If
		Next

		txtWriter.WriteLine(vbTab & "Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew")
		txtWriter.WriteLine(vbTab & vbTab & "Get")
		txtWriter.WriteLine(vbTab & vbTab & "Return m_bIsNew")
		txtWriter.WriteLine(vbTab & vbTab & "End Get")
		txtWriter.WriteLine(vbTab & "End Property")
		txtWriter.WriteLine("")

		' HasChanges is True only while the hashtable holds at least one edit. Load, Clear, Add
		' and a successful Update empty it.
		txtWriter.WriteLine(vbTab & "Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges")
		txtWriter.WriteLine(vbTab & vbTab & "Get")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Return (m_UpdateHash.Count > 0)")
		txtWriter.WriteLine(vbTab & vbTab & "End Get")
		txtWriter.WriteLine(vbTab & "End Property")

		txtWriter.WriteLine("#End Region")
		txtWriter.WriteLine("")

		' constructor
		txtWriter.WriteLine(vbTab & "Public Sub New (ByRef oDataClient as CDataClientBase)")
		txtWriter.WriteLine(vbTab & vbTab & "m_oDataClient = oDataClient")
		txtWriter.WriteLine(vbTab & vbTab & "m_UpdateHash = New Hashtable()")
		txtWriter.WriteLine(vbTab & vbTab & "m_bIsNew = True")
		txtWriter.WriteLine(vbTab & "End Sub")

		' Load
		txtWriter.WriteLine("")
		' The parameter is named with an underscore before the key column name, so it does not
		' clash with the property of the same name.
		txtWriter.WriteLine(vbTab & "Public Function Load(ByVal _" & sId & " as Integer) as Boolean Implements IDatabaseObject.Load")
		txtWriter.WriteLine(vbTab & vbTab & "Dim bRet as Boolean = False, SQL as String, oDr as IDataReader = Nothing")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "Try")
		' Load clears first. When no row matches, the object is left reset with IsNew True and the
		' function returns False.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Me.Clear()")
		txtWriter.WriteLine("")
		' The key is an Integer, so it is inserted into the SQL text with ToString and without
		' quoting.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "SQL = ""SELECT * FROM [" & tableName & "] WHERE " & sId & " = "" & _" & sId & ".ToString()")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "oDr = m_oDataClient.ExecuteReader(SQL)")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "If oDr.Read() Then")
		' read in fields... "generated code".

		Dim builtLoadCode As String = Environment.NewLine
		For Each dr As DataRow In dt.Rows
			If dr("DATA_TYPE").ToString() <> "image" AndAlso dr("DATA_TYPE").ToString() <> "timestamp" Then
				' do not pre-read in image based fields!
				Dim colInfo As ColumnInfo = GetColSchema(dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString())

				' The key column is assigned with a direct CType cast and raises no Changed event,
				' which matches the key having no event declared.
				If dr("COLUMN_NAME").ToString() = sId Then
					' the primary key is cast straight into its field
					txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "If Not IsDBNull(oDr(""" & dr("COLUMN_NAME") & """)) Then " & colInfo.PrivateName & " = CType(oDr(""" & dr("COLUMN_NAME") & """), " & colInfo.CodeDataType & ")")
				Else
					' all other fields require "converting" from the DataReader
					' convert the database specific data into .NET compatible data types
					txtWriter.Write(vbTab & vbTab & vbTab & vbTab & "If Not IsDBNull(oDr(""" & dr("COLUMN_NAME") & """)) Then ")

					' The conversion is chosen by the mapped VB type. For example, a bigint column
					' named Total emits "m_lngTotal = Convert.ToInt64(oDr("Total"))". Date falls
					' to Case Else and is cast with CType.
					Select Case colInfo.CodeDataType
						Case "Integer"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToInt32(oDr(""" & dr("COLUMN_NAME") & """))")
						Case "Short"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToInt16(oDr(""" & dr("COLUMN_NAME") & """))")
						Case "Long"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToInt64(oDr(""" & dr("COLUMN_NAME") & """))")
						Case "Double"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToDouble(oDr(""" & dr("COLUMN_NAME") & """))")
						Case "Decimal"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToDecimal(oDr(""" & dr("COLUMN_NAME") & """))")
						Case "DateTime"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToDateTime(oDr(""" & dr("COLUMN_NAME") & """))")
						Case "Boolean"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToBoolean(oDr(""" & dr("COLUMN_NAME") & """))")
						Case "String"
							txtWriter.WriteLine(colInfo.PrivateName & " = Convert.ToString(oDr(""" & dr("COLUMN_NAME") & """))")
						Case Else
							txtWriter.WriteLine(colInfo.PrivateName & " = CType(oDr(""" & dr("COLUMN_NAME") & """), " & colInfo.CodeDataType & ")")
					End Select

					' usually aside from primary keys, we will assume that the record being loaded is from the database, and therefore, remains unchanged.
					builtLoadCode &= vbTab & vbTab & vbTab & vbTab & "RaiseEvent " & dr("COLUMN_NAME") & "Changed(Me, New EventArgs())" & Environment.NewLine
				End If
			End If
		Next
		txtWriter.Write(builtLoadCode)

		txtWriter.WriteLine("")
		' Load assigns fields directly rather than through the setters, but the change table is
		' still cleared before the baseline hash is taken.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_UpdateHash.Clear()")
		' The hash of the freshly loaded ToString text becomes the baseline that Update later
		' compares against a re-read copy of the row.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_OriginalHashCode = Me.ToString().GetHashCode()")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_bIsNew = False")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "bRet = True")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & "Catch ex as Exception")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
		txtWriter.WriteLine(vbTab & vbTab & "Finally")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "If oDr IsNot Nothing Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "If Not oDr.IsClosed Then oDr.Close()")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "oDr = Nothing")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & "End Try")
		txtWriter.WriteLine(vbTab & vbTab & "Return bRet")
		txtWriter.WriteLine(vbTab & "End Function")

		' ToString
		txtWriter.WriteLine("")
		' Builds one "Column: value" line per loaded column under the class name. Because
		' GetHashCode hashes this text, every loaded column takes part in change detection.
		txtWriter.WriteLine(vbTab & "Public Overrides Function ToString() As String Implements IDatabaseObject.ToString")
		txtWriter.WriteLine(vbTab & vbTab & "Dim sb as New System.Text.StringBuilder(""" & className & """ & Environment.NewLine)")
		For Each dr As DataRow In dt.Rows
			If dr("DATA_TYPE").ToString() <> "image" AndAlso dr("DATA_TYPE").ToString() <> "timestamp" Then
				Dim colInfo As ColumnInfo = GetColSchema(dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString())
				If colInfo.CodeDataType = "String" Then
					txtWriter.WriteLine(vbTab & vbTab & "sb.Append(""" & dr("COLUMN_NAME") & ": "" & Me." & dr("COLUMN_NAME") & " & Environment.NewLine)")
				ElseIf colInfo.CodeDataType = "Decimal" OrElse colInfo.CodeDataType = "Double" OrElse colInfo.CodeDataType = "Single" Then
					' Decimal and Double use the general "G" format, so the text, and hence the
					' hash, comes out the same for the same value.
					txtWriter.WriteLine(vbTab & vbTab & "sb.Append(""" & dr("COLUMN_NAME") & ": "" & Me." & dr("COLUMN_NAME") & ".ToString(""G"") & Environment.NewLine)")
				Else
					txtWriter.WriteLine(vbTab & vbTab & "sb.Append(""" & dr("COLUMN_NAME") & ": "" & Me." & dr("COLUMN_NAME") & ".ToString() & Environment.NewLine)")
				End If
			End If
		Next
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "Return sb.ToString()")
		txtWriter.WriteLine(vbTab & "End Function")

		' Clear
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & "Public Sub Clear() Implements IDatabaseObject.Clear")
		' Clear resets the object to its constructed state. Edits, the hash baseline and every
		' field are reset, and IsNew becomes True.
		txtWriter.WriteLine(vbTab & vbTab & "If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "m_OriginalHashCode = 0")
		txtWriter.WriteLine("")
		For Each dr As DataRow In dt.Rows
			If dr("DATA_TYPE").ToString() <> "image" AndAlso dr("DATA_TYPE").ToString() <> "timestamp" Then
				Dim colInfo As ColumnInfo = GetColSchema(dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString())
				txtWriter.WriteLine(vbTab & vbTab & colInfo.PrivateName & " = " & defaultValue(colInfo.CodeDataType))
			End If
		Next
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "m_bIsNew = True")
		txtWriter.WriteLine(vbTab & "End Sub")

		' Update
		txtWriter.WriteLine("")
		' Update does nothing and returns False when there are no recorded edits. Only the edited
		' columns appear in the generated SET clause.
		txtWriter.WriteLine(vbTab & "Public Function Update(Optional ByVal CheckForDifferences as Boolean = True) as Boolean Implements IDatabaseObject.Update")
		txtWriter.WriteLine(vbTab & vbTab & "Dim bRet as Boolean = False")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "If Me.HasChanges Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "If CheckForDifferences Then")
		' Optimistic concurrency check. A second instance is built through the public constructor
		' that takes the data client, and the current row is loaded into it. If its hash differs
		' from the baseline saved at the last Load, Add or Update, another writer changed the row,
		' and UnderlyingDataHasChangedException is thrown before anything is written.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "Dim chk" & className & " As IDatabaseObject = Activator.CreateInstance(Me.GetType(), _")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Reflection.BindingFlags.CreateInstance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.Static, _")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Nothing, New Object() {m_oDataClient}, Nothing)")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "chk" & className & ".Load(Me." & sId & ")")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "If chk" & className & ".GetHashCode() <> m_OriginalHashCode Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Throw New UnderlyingDataHasChangedException()")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Try")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "Dim myEnumerator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "Dim mySql As String = """"")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "While myEnumerator.MoveNext()")
		' A separator is added before every assignment except the first. Edits to Name and Active
		' yield "Name = <quoted>, Active = 1".
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "If mySql.Length > 0 Then mySql &= "", """)
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "If TypeOf myEnumerator.Value Is DateTime Then")
		' An unset DateTime, meaning Nothing or MinValue (the default from Clear), is written as
		' SQL null. Any other value goes through the client's FormatDate.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "If (myEnumerator.Value = Nothing) OrElse (Convert.ToDateTime(myEnumerator.Value) = DateTime.MinValue) Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = null""")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Else")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = "" & m_oDataClient.FormatDate(Convert.ToDateTime(myEnumerator.Value))")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "ElseIf TypeOf myEnumerator.Value Is Date Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "If (myEnumerator.Value = Nothing) OrElse (Convert.ToDateTime(myEnumerator.Value) = Date.MinValue) Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = null""")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Else")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = "" & m_oDataClient.FormatDate(Convert.ToDateTime(myEnumerator.Value), True)")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "ElseIf TypeOf myEnumerator.Value Is Boolean Then")
		' Booleans become the literals 1 and 0.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = "" & IIf(Boolean.Parse(myEnumerator.Value.ToString()), ""1"", ""0"")")
		' Values that CDataClientBase.IsNumeric accepts are written unquoted with
		' Convert.ToString. Anything else falls through to the string branch.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "ElseIf CDataClientBase.IsNumeric(myEnumerator.Value) Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = "" & Convert.ToString(myEnumerator.Value)")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Else")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "If ((myEnumerator.Key.ToString() = ""Notes"" AndAlso myEnumerator.Value.ToString() = """") OrElse _")
		' An empty string is written as null, so clearing a text property stores null rather than
		' an empty value. Non-empty strings go through CDataClientBase.Quote.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "(Convert.ToString(myEnumerator.Value) = String.Empty)) Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = null""")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Else")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "mySql &= myEnumerator.Key.ToString() & "" = "" & CDataClientBase.Quote(Convert.ToString(myEnumerator.Value))")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "End While")
		' The WHERE clause uses the key field with the integer m_i prefix that GetColSchema gives
		' to int, smallint and tinyint columns.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "mySql &= "" WHERE " & sId & " = "" & m_i" & sId & ".ToString()")
		txtWriter.WriteLine("")
		' Success requires exactly one affected row. Only then are edits cleared and the baseline
		' re-hashed, so a failed or zero-row update keeps the pending edits for a retry.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "If (m_oDataClient.ExecuteNonQuery(""UPDATE [" & tableName & "] SET "" & mySql) = 1) Then")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_UpdateHash.Clear()")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_OriginalHashCode = Me.ToString().GetHashCode()")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_bIsNew = False")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "bRet = True")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Catch ex As Exception")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "Throw ex" & Environment.NewLine & vbTab & vbTab & vbTab & "End Try")
		txtWriter.WriteLine(vbTab & vbTab & "End If")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "Return bRet")
		txtWriter.WriteLine(vbTab & "End Function")

		' Delete
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & "Public Function Delete() As Boolean Implements IDatabaseObject.Delete")
		txtWriter.WriteLine(vbTab & vbTab & "Dim bRet As Boolean = False, SQL As String")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "Try")
		' Delete targets the row by the key field.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "SQL = ""DELETE FROM [" & tableName & "] WHERE " & sId & " = "" & m_i" & sId & ".ToString()")
		' Returns True only when exactly one row was removed. IsNew is set True afterwards either
		' way.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "bRet = (m_oDataClient.ExecuteNonQuery(SQL) = 1)")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "m_bIsNew = True")
		txtWriter.WriteLine(vbTab & vbTab & "Catch ex As Exception")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
		txtWriter.WriteLine(vbTab & vbTab & "End Try")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "Return bRet")
		txtWriter.WriteLine(vbTab & "End Function")

		' Add
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & "Public Function Add() As Boolean Implements IDatabaseObject.Add")
		txtWriter.WriteLine(vbTab & vbTab & "Dim bRet As Boolean = False")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "Try")
		' The column list skips the key, image and timestamp columns.
		txtWriter.Write(vbTab & vbTab & vbTab & "Dim mySql As String = ""INSERT INTO [" & tableName & "] (")
		Dim builtSQL As String = ""
		' lastValueRow records the index of the last column that will appear in the VALUES list.
		' The value loop uses it to omit the trailing comma.
		Dim lastValueRow As Integer = -1

		For x As Integer = 0 To dt.Rows.Count - 1
			Dim dr As DataRow = dt.Rows(x)
			If dr("COLUMN_NAME").ToString <> sId AndAlso dr("DATA_TYPE").ToString() <> "image" AndAlso dr("DATA_TYPE").ToString() <> "timestamp" Then
				Dim colInfo As ColumnInfo = GetColSchema(dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString())
				If builtSQL.Length > 0 Then builtSQL &= ", "
				builtSQL &= colInfo.ColumnName
				lastValueRow = x
			End If

			' The column list is written on the final schema row even when that row is itself
			' skipped. For columns Id (key), Name varchar, Photo image and Active bit, it emits
			' "INSERT INTO [T] (Name, Active) VALUES (" followed by a line continuation.
			If x = dt.Rows.Count - 1 Then txtWriter.WriteLine(builtSQL & ") VALUES (""" & " & _")
		Next

		For x As Integer = 0 To dt.Rows.Count - 1
			Dim dr As DataRow = dt.Rows(x)
			If dr("COLUMN_NAME").ToString <> sId And dr("DATA_TYPE").ToString() <> "image" And dr("DATA_TYPE").ToString() <> "timestamp" Then
				Dim colInfo As ColumnInfo = GetColSchema(dr("COLUMN_NAME").ToString(), dr("DATA_TYPE").ToString())
				If colInfo.CodeDataType = "String" Then
					' A string equal to its default is sent as Null. Otherwise it is quoted by
					' CDataClientBase.Quote.
					txtWriter.Write(vbTab & vbTab & vbTab & vbTab & "IIf(" & colInfo.PrivateName & " <> " & defaultValue(colInfo.CodeDataType) & ", CDataClientBase.Quote(" & colInfo.PrivateName & "), ""Null"") & ")
				ElseIf colInfo.CodeDataType = "DateTime" Then
					txtWriter.Write(vbTab & vbTab & vbTab & vbTab & "IIf(" & colInfo.PrivateName & " <> " & defaultValue(colInfo.CodeDataType) & ", m_oDataClient.FormatDate(" & colInfo.PrivateName & "), ""Null"") & ")
				ElseIf colInfo.CodeDataType = "Date" Then
					txtWriter.Write(vbTab & vbTab & vbTab & vbTab & "IIf(" & colInfo.PrivateName & " <> " & defaultValue(colInfo.CodeDataType) & ", m_oDataClient.FormatDate(" & colInfo.PrivateName & ", True), ""Null"") & ")
				ElseIf colInfo.CodeDataType = "Boolean" Then
					' Booleans are always written as 1 or 0 and never as Null.
					txtWriter.Write(vbTab & vbTab & vbTab & vbTab & "IIf(" & colInfo.PrivateName & ", ""1"", ""0"") & ")
				Else
					' Other types are compared with their defaultValue text and written with
					' ToString, or as Null when equal.
					txtWriter.Write(vbTab & vbTab & vbTab & vbTab & "IIf(" & colInfo.PrivateName & " <> " & defaultValue(colInfo.CodeDataType) & ", " & colInfo.PrivateName & ".ToString(), ""Null"") & ")
				End If

				' In the example above, Name (index 1) is followed by ", " and Active (index 3 =
				' lastValueRow) is not, so the text closes as "... & IIf(m_bActive, "1", "0") &
				' ")".
				If x < lastValueRow Then txtWriter.Write(""", "" & ")
				txtWriter.WriteLine("_")
			End If
		Next

		txtWriter.WriteLine(vbTab & vbTab & vbTab & """)""")
		txtWriter.WriteLine("")
		' The new row's key is read back with the insert, so another client's insert is never
		' taken for it.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Dim oKey As Object = m_oDataClient.ExecuteInsert(mySql)")
		' A DBNull key means the insert gave no identity back. The object then stays new and Add
		' returns False.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "If Not IsDBNull(oKey) Then")
		' The returned key is stored in the m_i-prefixed key field. Clearing the edits and
		' re-hashing then makes the object match the inserted row.
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_i" & sId & " = Convert.ToInt32(oKey)")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_bIsNew = False")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_UpdateHash.Clear()")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_OriginalHashCode = Me.ToString().GetHashCode()")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "bRet = True")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "End If")
		txtWriter.WriteLine(vbTab & vbTab & "Catch ex As Exception")
		txtWriter.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
		txtWriter.WriteLine(vbTab & vbTab & "End Try")
		txtWriter.WriteLine("")
		txtWriter.WriteLine(vbTab & vbTab & "Return bRet")
		txtWriter.WriteLine(vbTab & "End Function")

		' class end
		txtWriter.WriteLine("")
		txtWriter.WriteLine("End Class")

		' The optional collection class holds the same data client and supplies the override that
		' builds a loaded object for a given key.
		If (createCollectionClass) Then
			txtWriter.WriteLine("")
			txtWriter.WriteLine("")
			txtWriter.WriteLine("Public Class " & className & "Collection : Inherits CollectionOnDemand(Of " & className & ")")
			txtWriter.WriteLine(vbTab & "Private m_oDataClient As CDataClientBase")
			txtWriter.WriteLine("")
			txtWriter.WriteLine(vbTab & "Public Sub New(ByRef _oDataClient As CDataClientBase)")
			txtWriter.WriteLine(vbTab & vbTab & "m_oDataClient = _oDataClient")
			txtWriter.WriteLine(vbTab & "End Sub")
			txtWriter.WriteLine("")
			txtWriter.WriteLine(vbTab & "Protected Overrides Function LoadObject(ByVal id As Integer) As " & className)
			txtWriter.WriteLine(vbTab & vbTab & "Dim obj As New " & className & "(m_oDataClient)")
			txtWriter.WriteLine(vbTab & vbTab & "obj.Load(id)")
			txtWriter.WriteLine(vbTab & vbTab & "Return obj")
			txtWriter.WriteLine(vbTab & "End Function")
			txtWriter.WriteLine("")
			txtWriter.WriteLine(vbTab & "Public Function CollectAll() As Boolean")
			' CollectAll selects only the bracketed key column, which satisfies Collect's
			' requirement that the key be the first field.
			txtWriter.WriteLine(vbTab & vbTab & "Return Collect(""SELECT [" & sId & "] FROM [" & tableName & "]"")")
			txtWriter.WriteLine(vbTab & "End Function")
			txtWriter.WriteLine("")
			txtWriter.WriteLine(vbTab & "Private Function Collect(ByVal _SQL As String) As Boolean")
			txtWriter.WriteLine(vbTab & vbTab & "' NOTE: this function assumes the (integer) primary key field is specified in the SQL query as the first field returned.")
			txtWriter.WriteLine(vbTab & vbTab & "Dim ds As New DataSet(), oDa As IDataAdapter, oDr As DataTableReader = Nothing")
			txtWriter.WriteLine(vbTab & vbTab & "Dim bRet As Boolean = False")
			txtWriter.WriteLine(vbTab & vbTab & "Try")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "oDa = m_oDataClient.DataAdapter(_SQL)")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "oDa.Fill(ds)")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "oDa = Nothing")
			txtWriter.WriteLine("")
			' The check compares the first result column's name with the key column name, and is
			' case-sensitive as an ordinary string comparison. A query whose first column is not
			' the key throws before any key is added.
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "If ds.Tables(0).Columns(0).ColumnName <> """ & sId & """ Then")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "Throw New Exception(""In collecting records for a CollectionOnDemand(Of " & className & "), the primary key [" & sId & "] must be the first field found in the result set."")")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "End If")
			txtWriter.WriteLine("")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "oDr = ds.Tables(0).CreateDataReader()")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "While oDr.Read()")
			' Each row's first field is converted to Integer and passed to AddID.
			txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "Me.AddID(Convert.ToInt32(oDr(0)))")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "End While")
			txtWriter.WriteLine("")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "bRet = True")
			txtWriter.WriteLine(vbTab & vbTab & "Catch ex As Exception")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
			txtWriter.WriteLine(vbTab & vbTab & "Finally")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "If oDr IsNot Nothing Then")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "If Not oDr.IsClosed Then oDr.Close()")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & vbTab & "oDr.Dispose()")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "End If")
			txtWriter.WriteLine(vbTab & vbTab & vbTab & "ds.Dispose()")
			txtWriter.WriteLine(vbTab & vbTab & "End Try")
			txtWriter.WriteLine("")
			txtWriter.WriteLine(vbTab & vbTab & "Return bRet")
			txtWriter.WriteLine(vbTab & "End Function")
			txtWriter.WriteLine("")
			txtWriter.WriteLine("End Class")
		End If

		txtWriter.Close()
		Catch
			txtWriter.Close()
			File.Delete(m_OutputPath & System.IO.Path.DirectorySeparatorChar & className & ".vb")
			Throw
		End Try
	End Sub

	''' <summary>
	''' Maps a VB type name to the initializer text used in field declarations, Clear and Add's
	''' comparisons. Matching is case-sensitive. Of the names GetColSchema produces, only "DateTime"
	''' and "Date" match a case; "String", "Integer", "Boolean" and the rest receive "Nothing",
	''' which VB turns into the type's default on assignment.
	''' </summary>
	Private Function defaultValue(ByVal dataType As String) As String
		Dim defVal As String = "Nothing"
		Select Case dataType
			Case "string"
				defVal = "String.Empty"
			Case "DateTime"
				defVal = "DateTime.MinValue"
			Case "Date"
				defVal = "Date.MinValue"
			Case "bool"
				defVal = "false"
			Case "int", "decimal"
				defVal = "0"
		End Select
		Return defVal
	End Function

	''' <summary>
	''' Maps a SQL type name to a VB type and a field name built from a type prefix plus the raw
	''' column name. For example, "bit" on Active gives "m_bActive" As Boolean. Callers filter image
	''' columns out before calling, since "image" is not listed and would throw as unsupported.
	''' </summary>
	Private Function GetColSchema(ByVal _sColName As String, ByVal sqlDataType As String) As ColumnInfo
		Dim colInfo As New ColumnInfo()
		colInfo.ColumnName = _sColName
		' A column named date in any letter case is bracketed in ColumnName only. The private
		' field still uses the raw name, so a date column yields the field m_dtdate.
		If colInfo.ColumnName.ToLower() = "date" Then colInfo.ColumnName = "[" & colInfo.ColumnName & "]"

		Select Case sqlDataType
			Case "tinyint"
				colInfo.PrivateName = "m_i" & _sColName
				colInfo.CodeDataType = "Short"
			Case "bigint"
				colInfo.PrivateName = "m_lng" & _sColName
				colInfo.CodeDataType = "Long"
			Case "bit"
				colInfo.PrivateName = "m_b" & _sColName
				colInfo.CodeDataType = "Boolean"
			' Timestamp maps to DateTime here, though every caller skips timestamp columns before
			' reaching this function.
			Case "datetime", "smalldatetime", "timestamp"
				colInfo.PrivateName = "m_dt" & _sColName
				colInfo.CodeDataType = "DateTime"
			Case "decimal", "money", "numeric", "smallmoney"
				colInfo.PrivateName = "m_d" & _sColName
				colInfo.CodeDataType = "Decimal"
			Case "real", "float"
				colInfo.PrivateName = "m_dbl" & _sColName
				colInfo.CodeDataType = "Double"
			Case "int", "smallint"
				colInfo.PrivateName = "m_i" & _sColName
				colInfo.CodeDataType = "Integer"
			Case "ntext", "nvarchar", "text", "varchar", "char", "nchar"
				colInfo.PrivateName = "m_s" & _sColName
				colInfo.CodeDataType = "String"
			Case "date"
				colInfo.PrivateName = "m_dt" & _sColName
				colInfo.CodeDataType = "Date"
			Case Else
				' Any SQL type not listed throws and aborts generation. Through the Catch in
				' BuildClassFromTable, the partial output file is then removed.
				Throw New Exception("unsupported data type! " & sqlDataType)
		End Select
		Return colInfo
	End Function

End Class
