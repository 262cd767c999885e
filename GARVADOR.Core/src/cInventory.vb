' Maps one row of the Inventory table to an object that tracks its own edits and writes them back
' with generated SQL through a shared data client. Each property setter records the changed column
' in an update table and raises a change event. Load fills the fields and then empties that table,
' so loaded values do not count as edits. Update uses the table to build the SET list, and
' beforehand compares a hash of the stored row with the hash taken at the last load or save. Add
' inserts every field and takes back the generated key.
Imports System.Text
Imports fenvibex.DataTools

''' <summary>Represents a record in the "Inventory" table.</summary>
Public Class cInventory
  Implements IDatabaseObject

  ''' <summary>
  ''' Hash of the ToString text as stored at the last Load, Add or Update; zero after Clear, and
  ''' compared by Update to see whether someone else changed the row.
  ''' </summary>
  Private m_OriginalHashCode As Integer = 0

  ''' <summary>InventoryNumber</summary>
  Private m_iInventoryNumber As Integer = 0
  ''' <summary>InventoryID</summary>
  Private m_sInventoryID As String = ""
  ''' <summary>AssistanceID</summary>
  Private m_iAssistanceID As Integer = 0
  ''' <summary>Description</summary>
  Private m_sDescription As String = ""
  ''' <summary>Quantity</summary>
  Private m_iQuantity As Integer = 0
  ''' <summary>Value</summary>
  Private m_dValue As Decimal = 0
  ''' <summary>SiteID</summary>
  Private m_iSiteID As Integer = 0
  ''' <summary>GrantID</summary>
  Private m_iGrantID As Integer = 0
  ''' <summary>Date</summary>
  Private m_dDate As DateTime = Nothing

  ' The following Events are raised when the Corresponding 
  ' public property values change
  Public Event InventoryIDChanged As EventHandler
  Public Event AssistanceIDChanged As EventHandler
  Public Event DescriptionChanged As EventHandler
  Public Event QuantityChanged As EventHandler
  Public Event ValueChanged As EventHandler
  Public Event SiteIDChanged As EventHandler
  Public Event GrantIDChanged As EventHandler
  Public Event DateChanged As EventHandler

  ''' <summary>
  ''' Client used for every query, and also to format dates in the generated SQL.
  ''' </summary>
  Private m_oDataClient As CDataClientBase
  ''' <summary>
  ''' Column name to new value, holding only properties set to a different value since the last load
  ''' or save; its keys go straight into the UPDATE statement.
  ''' </summary>
  Private m_UpdateHash As Hashtable
  ''' <summary>
  ''' True until a row is loaded or inserted, and again after Clear or Delete.
  ''' </summary>
  Private m_bIsNew As Boolean

#Region "Properties"
  ''' <summary>Implements the UniqueIdentifier member of IDatabaseObject.  Returns a unique identifier for this object</summary>
  Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
    <System.Diagnostics.DebuggerStepThrough()> Get
      ' Zero until Load finds a row or Add inserts one.
      Return InventoryNumber
    End Get
  End Property

  ''' <summary>InventoryNumber</summary>
  Public ReadOnly Property InventoryNumber() As Integer
    Get
      Return m_iInventoryNumber
    End Get
  End Property

  ''' <summary>InventoryID</summary>
  Public Property InventoryID() As String
    Get
      Return m_sInventoryID
    End Get
    Set(ByVal value As String)
      ' Assigning the same value does nothing, so no update entry and no event; a repeated change
      ' overwrites the single key, and each column appears once in the UPDATE.
      If m_sInventoryID <> value Then
        m_sInventoryID = value
        If m_UpdateHash.ContainsKey("InventoryID") Then
          m_UpdateHash("InventoryID") = m_sInventoryID
        Else
          m_UpdateHash.Add("InventoryID", m_sInventoryID)
        End If
        RaiseEvent InventoryIDChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>AssistanceID</summary>
  Public Property AssistanceID() As Integer
    Get
      Return m_iAssistanceID
    End Get
    Set(ByVal value As Integer)
      If m_iAssistanceID <> value Then
        m_iAssistanceID = value
        If m_UpdateHash.ContainsKey("AssistanceID") Then
          m_UpdateHash("AssistanceID") = m_iAssistanceID
        Else
          m_UpdateHash.Add("AssistanceID", m_iAssistanceID)
        End If
        RaiseEvent AssistanceIDChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>Description</summary>
  Public Property Description() As String
    Get
      Return m_sDescription
    End Get
    Set(ByVal value As String)
      If m_sDescription <> value Then
        m_sDescription = value
        If m_UpdateHash.ContainsKey("Description") Then
          m_UpdateHash("Description") = m_sDescription
        Else
          m_UpdateHash.Add("Description", m_sDescription)
        End If
        RaiseEvent DescriptionChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>Quantity</summary>
  Public Property Quantity() As Integer
    Get
      Return m_iQuantity
    End Get
    Set(ByVal value As Integer)
      If m_iQuantity <> value Then
        m_iQuantity = value
        If m_UpdateHash.ContainsKey("Quantity") Then
          m_UpdateHash("Quantity") = m_iQuantity
        Else
          m_UpdateHash.Add("Quantity", m_iQuantity)
        End If
        RaiseEvent QuantityChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>Value</summary>
  Public Property Value() As Decimal
    Get
      Return m_dValue
    End Get
    Set(ByVal value As Decimal)
      If m_dValue <> value Then
        m_dValue = value
        If m_UpdateHash.ContainsKey("Value") Then
          m_UpdateHash("Value") = m_dValue
        Else
          m_UpdateHash.Add("Value", m_dValue)
        End If
        RaiseEvent ValueChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>SiteID</summary>
  Public Property SiteID() As Integer
    Get
      Return m_iSiteID
    End Get
    Set(ByVal value As Integer)
      If m_iSiteID <> value Then
        m_iSiteID = value
        If m_UpdateHash.ContainsKey("SiteID") Then
          m_UpdateHash("SiteID") = m_iSiteID
        Else
          m_UpdateHash.Add("SiteID", m_iSiteID)
        End If
        RaiseEvent SiteIDChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>GrantID</summary>
  Public Property GrantID() As Integer
    Get
      Return m_iGrantID
    End Get
    Set(ByVal value As Integer)
      If m_iGrantID <> value Then
        m_iGrantID = value
        If m_UpdateHash.ContainsKey("GrantID") Then
          m_UpdateHash("GrantID") = m_iGrantID
        Else
          m_UpdateHash.Add("GrantID", m_iGrantID)
        End If
        RaiseEvent GrantIDChanged(Me, New EventArgs())
      End If
    End Set
  End Property

  ''' <summary>Date</summary>
  Public Property [Date]() As DateTime
    Get
      Return m_dDate
    End Get
    Set(ByVal value As DateTime)
      If m_dDate <> value Then
        m_dDate = value
        ' The key is bracketed because Update writes keys into the SQL as column names.
        If m_UpdateHash.ContainsKey("[Date]") Then
          m_UpdateHash("[Date]") = m_dDate
        Else
          m_UpdateHash.Add("[Date]", m_dDate)
        End If
        RaiseEvent DateChanged(Me, New EventArgs())
      End If
    End Set
  End Property
#End Region

#Region "Sub Methods"
  ''' <summary>Implements the ReLoad member of IDatabaseObject.  Insures the object is populated with data directly from the database.</summary>
  Public Sub ReLoad() Implements IDatabaseObject.ReLoad
    ' An Integer compared with Nothing is compared with 0, so an object never loaded or added is
    ' left as it is.
    If Not InventoryNumber = Nothing Then
      Dim iInventoryNumber As Integer = InventoryNumber
      Clear()
      Load(iInventoryNumber)
    End If
  End Sub

  ''' <summary>Returns a Hash representation of the objects current state</summary>
  Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
    ' Built from ToString, so every field that ToString prints takes part in the concurrency check
    ' in Update.
    Return Me.ToString.GetHashCode
  End Function
#End Region

#Region "Public Constructors"
  ''' <summary>Creates a new instance of this object.</summary>
  ''' <param name="_oDataClient">A reference to the data client this object will use for CRUD operations</param>
  Public Sub New(ByRef _oDataClient As CDataClientBase)
    m_oDataClient = _oDataClient
    m_UpdateHash = New Hashtable
    m_bIsNew = True
  End Sub
#End Region

#Region "CRUDO-L Methods"

  ''' <summary>Returns a boolean value indicating that there are no persisted data contained in this class.</summary>
  Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
    Get
      Return m_bIsNew
    End Get
  End Property

  ''' <summary>Returns a boolean value indicating that this instance has changes that may need to be persisted.</summary>
  Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
    Get
      Return (m_UpdateHash.Count <> 0)
    End Get
  End Property

  Public Function Load(ByVal _InventoryNumber As Integer) As Boolean Implements IDatabaseObject.Load
    Dim sSQL As String
    Dim drResult As IDataReader = Nothing
    Dim bOK As Boolean = False

    Try

      Clear()
      ' Clearing first means a missing row leaves the object blank with IsNew still True, and the
      ' method returns False.
      sSQL = "SELECT * FROM [Inventory] WHERE InventoryNumber= " & _InventoryNumber
      drResult = m_oDataClient.ExecuteReader(sSQL)

      If drResult.Read() Then

        If Not IsDBNull(drResult("InventoryNumber")) Then
          ' Written to the field directly because InventoryNumber has no setter.
          m_iInventoryNumber = CInt(drResult("InventoryNumber"))
        End If
        If Not IsDBNull(drResult("InventoryID")) Then
          ' Goes through the setters, which fill the update table and raise change events; the
          ' table is emptied again below. A NULL column keeps the default that Clear set.
          InventoryID = CStr(drResult("InventoryID"))
        End If
        If Not IsDBNull(drResult("AssistanceID")) Then
          AssistanceID = CInt(drResult("AssistanceID"))
        End If
        If Not IsDBNull(drResult("Description")) Then
          Description = CStr(drResult("Description"))
        End If
        If Not IsDBNull(drResult("Quantity")) Then
          Quantity = CInt(drResult("Quantity"))
        End If
        If Not IsDBNull(drResult("Value")) Then
          Value = CDec(drResult("Value"))
        End If
        If Not IsDBNull(drResult("SiteID")) Then
          SiteID = CInt(drResult("SiteID"))
        End If
        If Not IsDBNull(drResult("GrantID")) Then
          GrantID = CInt(drResult("GrantID"))
        End If
        If Not IsDBNull(drResult("Date")) Then
          [Date] = CDate(drResult("Date"))
        End If

        ' Clear the update hash
        m_UpdateHash.Clear()
        ' Baseline for Update's check of whether the stored row has changed since this read.
        m_OriginalHashCode = Me.ToString.GetHashCode
        m_bIsNew = False

        bOK = True

      End If

    Catch exp As Exception
      Throw exp

    Finally
      ' Runs on success, on a missing row and on an exception, so the reader is closed in every
      ' case.
      If Not ((drResult Is Nothing) OrElse drResult.IsClosed) Then drResult.Close()
      drResult = Nothing

    End Try

    Return bOK

  End Function

  ''' <summary>
  ''' Adding a property without a line here hides changes to it from the hash comparison in Update.
  ''' </summary>
  Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
    Dim oSb As New StringBuilder("GARVADOR.Core::cInventory" & System.Environment.NewLine)

    oSb.Append("InventoryNumber: " & InventoryNumber & System.Environment.NewLine)
    oSb.Append("InventoryID: " & InventoryID & System.Environment.NewLine)
    oSb.Append("AssistanceID: " & AssistanceID & System.Environment.NewLine)
    oSb.Append("Description: " & Description & System.Environment.NewLine)
    oSb.Append("Quantity: " & Quantity & System.Environment.NewLine)
    oSb.Append("Value: " & Value & System.Environment.NewLine)
    oSb.Append("SiteID: " & SiteID & System.Environment.NewLine)
    oSb.Append("GrantID: " & GrantID & System.Environment.NewLine)
    oSb.Append("Date: " & [Date] & System.Environment.NewLine)

    Return oSb.ToString


  End Function

  Public Sub Clear() Implements IDatabaseObject.Clear
    ' Fields are reset directly rather than through the setters, so no change events are raised
    ' and nothing is added to the update table.
    If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

    m_OriginalHashCode = 0
    m_iInventoryNumber = 0
    m_sInventoryID = ""
    m_iAssistanceID = 0
    m_sDescription = ""
    m_iQuantity = 0
    m_dValue = 0
    m_iSiteID = 0
    m_iGrantID = 0
    m_dDate = Nothing
    m_bIsNew = True
  End Sub

  Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
    Dim sSQL As String
    Dim oEnum As IDictionaryEnumerator
    Dim bOK As Boolean = False
    Dim oCurrent As cInventory

    ' With no recorded changes nothing is sent and the result is False.
    If HasChanges() Then

      If CheckForDifferences Then

        ' A fresh copy is read so that its hash can be compared with the one taken when this
        ' object was read; any difference in a printed field raises the exception before anything
        ' is written.
        oCurrent = New cInventory(m_oDataClient)
        oCurrent.Load(InventoryNumber)

        If oCurrent.GetHashCode <> m_OriginalHashCode Then
          Throw New UnderlyingDataHasChangedException()
        End If

      End If

      Try
        ' Hashtable order is not fixed, so the columns in SET can appear in any order.
        oEnum = m_UpdateHash.GetEnumerator

        sSQL = "UPDATE [Inventory] SET "
        While oEnum.MoveNext
          ' Plain numbers go in unquoted; with Quantity set to 3 this adds "Quantity = 3, ". A
          ' String such as an InventoryID of "42" passes IsNumeric but is kept out by the type
          ' test and falls through to the quoted branch.
          If IsNumeric(oEnum.Value) AndAlso Not TypeOf oEnum.Value Is String AndAlso oEnum.Key <> "Value" Then
            sSQL &= oEnum.Key & " = " & oEnum.Value & ", "

          ElseIf IsNumeric(oEnum.Value) AndAlso oEnum.Key = "Value" Then
            ' The Decimal is written with the invariant culture, so 12.5 becomes "12.5" whatever
            ' the machine's decimal separator is.
            sSQL &= "[VALUE] = " & Convert.ToString(oEnum.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
          ElseIf IsDate(oEnum.Value) AndAlso Not TypeOf oEnum.Value Is String Then
            ' An unset DateTime equals DateTime.MinValue, so both tests catch it and the column is
            ' set to NULL rather than to a formatted minimum date.
            If oEnum.Value = Nothing OrElse oEnum.Value = DateTime.MinValue Then
              sSQL &= oEnum.Key & " = null, "
            Else
              sSQL &= oEnum.Key & " = " & m_oDataClient.FormatDate(CDate(oEnum.Value)) & ", "
            End If
          ElseIf (oEnum.Key = "Notes" And oEnum.Value = "") OrElse _
                    (TypeOf oEnum.Value Is String AndAlso oEnum.Value = String.Empty) Then
            ' An empty string is stored as NULL, not as a quoted empty string.
            sSQL &= oEnum.Key & " = null, "
          Else
            sSQL &= oEnum.Key & " = " & CDataClientBase.Quote(CStr(oEnum.Value)) & ", "
          End If

        End While

        ' Removes the trailing ", " left by the last entry; HasChanges guarantees at least one
        ' entry.
        sSQL = sSQL.Remove(sSQL.Length - 2, 2)
        sSQL &= " WHERE InventoryNumber=" & m_iInventoryNumber
        m_oDataClient.ExecuteNonQuery(sSQL)
        ' Emptied before the fresh read so that HasChanges reports False even if that read throws.
        m_UpdateHash.Clear()
        ' Taken again from a fresh read so the next Update checks against the state as stored.
        oCurrent = New cInventory(m_oDataClient)
        oCurrent.Load(m_iInventoryNumber)
        m_OriginalHashCode = oCurrent.GetHashCode
        m_bIsNew = False

        bOK = True

      Catch exp As Exception
        Throw exp

      End Try
    End If

    Return bOK

  End Function

  Public Function Delete() As Boolean Implements IDatabaseObject.Delete
    Dim sSQL As String
    Dim bOK As Boolean = False

    Try

      ' Only the row is removed; the fields keep their values, but IsNew is True again.
      sSQL = "DELETE FROM [Inventory] WHERE InventoryNumber = " & m_iInventoryNumber
      m_oDataClient.ExecuteNonQuery(sSQL)
      m_bIsNew = True

      bOK = True

    Catch exp As Exception
      Throw exp

    End Try

    Return bOK

  End Function

  Public Function Add() As Boolean Implements IDatabaseObject.Add
    Dim sSQL As String
    Dim bOK As Boolean = False
    Dim oInventoryNumber As Object
    Dim oCurrent As cInventory

    Try

      ' The column order here has to match the order of the values appended below.
      sSQL = "INSERT INTO [Inventory] (InventoryID, AssistanceID, Description, Quantity, [Value], SiteID, GrantID, [Date], "

      ' Drops the trailing ", " of the column list, so it ends at "[Date]".
      sSQL = sSQL.Remove(sSQL.Length - 2, 2)

      sSQL &= ") VALUES ("

      sSQL &= IIf(Not m_sInventoryID = Nothing, CDataClientBase.Quote(m_sInventoryID), "Null") & ", "
      ' IIf turns the Integer into a Boolean, so 0 inserts Null and any other value, such as 5,
      ' inserts 5. Quantity, SiteID and GrantID follow the same rule, which means a quantity of 0
      ' is stored as Null.
      sSQL &= IIf(m_iAssistanceID, m_iAssistanceID, "Null") & ", "
      sSQL &= IIf(Not m_sDescription = Nothing, CDataClientBase.Quote(m_sDescription), "Null") & ", "
      sSQL &= IIf(m_iQuantity, m_iQuantity, "Null") & ", "
      ' A Decimal of 0 counts as Nothing and is inserted as Null; other values use the invariant
      ' culture, as in Update.
      sSQL &= IIf(Not m_dValue = Nothing, m_dValue.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", "
      sSQL &= IIf(m_iSiteID, m_iSiteID, "Null") & ", "
      sSQL &= IIf(m_iGrantID, m_iGrantID, "Null") & ", "
      ' IIf evaluates both of its arguments, so FormatDate is called even for an unset date, whose
      ' result is then discarded in favour of Null.
      sSQL &= IIf(Not m_dDate = Nothing, m_oDataClient.FormatDate(m_dDate, False), "Null") & ", "
      sSQL &= ""

      ' Removes the ", " after the last value, before the list is closed.
      sSQL = sSQL.Remove(sSQL.Length - 2, 2)
      sSQL &= ")"

      ' The new key is read back with the insert, so another client's new row is never taken for it.
      oInventoryNumber = m_oDataClient.ExecuteInsert(sSQL)
      m_iInventoryNumber = CInt(oInventoryNumber)
      m_bIsNew = False
      ' Values set before the insert are now stored, so they no longer count as pending changes.
      m_UpdateHash.Clear()

      oCurrent = New cInventory(m_oDataClient)
      ' The hash comes from the stored row rather than from this object, so the next Update
      ' compares against what the database actually holds after the insert.
      oCurrent.Load(m_iInventoryNumber)
      m_OriginalHashCode = oCurrent.GetHashCode

      bOK = True

    Catch exp As Exception
      Throw exp

    End Try

    Return bOK

  End Function
#End Region

End Class
