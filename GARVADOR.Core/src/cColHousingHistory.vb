''' <summary>
''' Represents a collection of cHousingHistory objects that are loaded on an as needed basis.
''' </summary>
Public Class cColHousingHistory
  Inherits fenvibex.DataTools.CollectionOnDemand(Of cHousingHistory)

  Private m_bIsReplica As Boolean
  Private m_oDataClient As fenvibex.DataTools.CDataClientBase

  ''' <summary>
  ''' Public constructor.
  ''' </summary>
  ''' <param name="_oDataClient">CDataClientBase object.</param>
  ''' <param name="_bisReplica">Replica flag passed to each loaded cHousingHistory object.</param>
  Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bisReplica As Boolean)
    m_oDataClient = _oDataClient
    m_bIsReplica = _bisReplica
  End Sub
  ''' <summary>
  ''' Gets all the housing history records for a person.
  ''' </summary>
  ''' <param name="_iPersonID">PersonID</param>
  ''' <returns>True if successful</returns>
  Public Function CollectByPersonID(_iPersonID As Integer) As Boolean
    Dim oBuildSQL As New fenvibex.DataTools.CBuildSQL

    oBuildSQL.SQL = "SELECT HID FROM [Housing History] "
    oBuildSQL.AddItem("PersonID = " & _iPersonID)
    ' IDs are added oldest date first.
    oBuildSQL.Order = "Date ASC"

    Return Collect(oBuildSQL.SQL)
  End Function

  Private Function Collect(_SQL As String) As Boolean
    Dim oDataSet As New System.Data.DataSet
    Dim oDTR As System.Data.DataTableReader = Nothing
    Dim lSuccess As Boolean = False

    Try
      m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)
      oDTR = oDataSet.Tables(0).CreateDataReader

      Do While oDTR.Read
        ' Only IDs are stored here; each record is loaded by LoadObject when first needed.
        Me.AddID(CInt(oDTR("HID")))
      Loop
      oDTR.Close()

      lSuccess = True
    Catch oEx As Exception
      If Not IsNothing(oDTR) Then
        oDTR.Close()
      End If
      Throw oEx
    Finally
      oDataSet.Dispose()
    End Try
    ' Only reached on success, so this never returns False; failures reach the caller as
    ' exceptions.
    Return lSuccess
  End Function
  ''' <summary>
  ''' Tests if a Housing History record for a person at a specific address exists.
  ''' </summary>
  ''' <param name="_DataClient">Database connection.</param>
  ''' <param name="_PersonID">PersonID to find.</param>
  ''' <param name="_Address">Address to find.</param>
  ''' <param name="_City">City to find.</param>
  ''' <param name="_StateID">StateID to find.</param>
  ''' <param name="_ZipCode">ZipCode to find.</param>
  ''' <returns>True if a record is found.</returns>
  Public Shared Function RecordExists(ByRef _DataClient As fenvibex.DataTools.CDataClientBase, _PersonID As Integer, _Address As String, _City As String, _StateID As Integer, _ZipCode As String) As Boolean
    Dim oBuildSQL As New fenvibex.DataTools.CBuildSQL
    Dim oResult As Object
    Dim lRet As Boolean = False

    'build SQL
    oBuildSQL.SQL = "SELECT Count(HID) FROM [Housing History]"
    oBuildSQL.AddItem("PersonID = " & _PersonID)
    ' Null, empty and all-blank input are treated alike and match only rows whose column is null
    ' or blank, not every row.
    If _Address = Nothing OrElse _Address.Trim = String.Empty Then
      oBuildSQL.AddItem("Address is Null or LTrim(RTrim(Address)) = ''")
    Else
      ' Address is a partial match (the trimmed input anywhere in the trimmed column), while City
      ' and ZipCode must match exactly after trimming.
      oBuildSQL.AddItem("LTrim(RTrim(Address)) Like " & fenvibex.DataTools.CDataClientBase.Quote("%" & _Address.Trim & "%"))
    End If
    If _City = Nothing OrElse _City.Trim = String.Empty Then
      oBuildSQL.AddItem("City is Null or LTrim(RTrim(City)) = ''")
    Else
      oBuildSQL.AddItem("LTrim(RTrim(City)) = " & fenvibex.DataTools.CDataClientBase.Quote(_City.Trim))
    End If
    ' A StateID of zero or less means no state and matches only rows with a null StateID.
    If _StateID > 0 Then
      oBuildSQL.AddItem("StateID = " & _StateID)
    Else
      oBuildSQL.AddItem("StateID is Null")
    End If
    If _ZipCode = Nothing OrElse _ZipCode.Trim = String.Empty Then
      oBuildSQL.AddItem("ZipCode is Null or LTrim(RTrim(ZipCode)) = ''")
    Else
      oBuildSQL.AddItem("LTrim(RTrim(ZipCode)) = " & fenvibex.DataTools.CDataClientBase.Quote(_ZipCode.Trim))
    End If

    'execute it
    oResult = _DataClient.ExecuteScalar(oBuildSQL.SQL)

    ' Guards against a DBNull result; anything but a count above zero returns False.
    If Not IsDBNull(oResult) Then
      lRet = (Convert.ToInt32(oResult) > 0)
    End If

    Return lRet
  End Function
  Protected Overrides Function LoadObject(ByVal id As Integer) As cHousingHistory
    ' Every loaded record shares this collection's data client and replica flag.
    Dim io_Obj As New cHousingHistory(m_oDataClient, m_bIsReplica, 0, 0)

    io_Obj.Load(id)

    Return io_Obj
  End Function
End Class
