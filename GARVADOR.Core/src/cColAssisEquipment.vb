' Gathers the assistance-equipment IDs linked to a person and turns each ID into a loaded
' cAssisEquipment object. CollectByPersonID builds a query for that person's HID values ordered by
' loan date, Collect runs it and passes each HID to the base class's AddID, and LoadObject builds
' an item from an ID using the data client and replica flag kept by the constructor.
Imports fenvibex.DataTools

Public Class cColAssisEquipment
    Inherits CollectionOnDemand(Of cAssisEquipment)

    Private m_bIsReplica As Boolean
    Private m_oDataClient As CDataClientBase

    Protected Overrides Function LoadObject(id As Integer) As cAssisEquipment
        ' Each item gets the same data client and replica flag as the collection, so all items
        ' read from the same source.
        Dim oAssisEquipment As New cAssisEquipment(m_oDataClient, m_bIsReplica)
        oAssisEquipment.Load(id)
        Return oAssisEquipment
    End Function

    ''' <summary>
    ''' Creates a new instance of a cColAssisEquipment collection
    ''' </summary>
    ''' <param name="_oDataClient">A reference to a DataClient object</param>
    ''' <remarks>
    ''' A collection of cAssisEquipment objects.
    ''' </remarks>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bisReplica As Boolean)
        MyBase.New()
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub

    Public Function CollectByPersonID(_iPersonID As Integer) As Boolean
        Dim _SQL As New CBuildSQL()
        _SQL.SQL = "SELECT HID FROM [People-Assistance Junction] "
        _SQL.AddItem("PersonID = " & _iPersonID)
        _SQL.Order = "AssisLoanDate ASC"
        Return Collect(_SQL.SQL)
    End Function

    Private Function Collect(_SQL As String) As Boolean
        Dim _ds As New DataSet()
        Dim _rs As DataTableReader = Nothing
        Dim _result As Boolean = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(_ds)
            _rs = _ds.Tables(0).CreateDataReader
            While _rs.Read
                ' Only the HID is read here; the full object is built later by LoadObject.
                AddID(CInt(_rs("HID")))
            End While
            _rs.Close()
            _result = True
        Catch ex As Exception
            ' The reader is closed before rethrowing, and the Finally block still disposes the
            ' DataSet.
            If Not IsNothing(_rs) Then _rs.Close()
            Throw ex
        Finally
            _ds.Dispose()
        End Try
        ' Errors are rethrown, not returned, so a False result never comes back; a run that
        ' finishes returns True, even with zero rows.
        Return _result
    End Function
End Class
