' Gathers the HID values of Disabilities rows for one person and turns each into a cDisability
' only when LoadObject is called for that ID. CollectByPersonID builds the query, and Collect runs
' it and adds each ID. The data client and replica flag given to the constructor are passed on to
' every loaded object.
Imports fenvibex.DataTools

Public Class cColDisabilities
    Inherits CollectionOnDemand(Of cDisability)

    Private m_oDataClient As CDataClientBase
    Private m_bIsReplica As Boolean

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bIsReplica
    End Sub

    Protected Overloads Overrides Function LoadObject(uniqueIdentifier As Integer) As cDisability
        Dim oDisability As New cDisability(m_oDataClient, m_bIsReplica)
        oDisability.Load(uniqueIdentifier)
        Return oDisability
    End Function

    Public Function CollectByPersonID(_iPersonID As Integer) As Boolean
        Dim oSQLBuilder As New CBuildSQL

        oSQLBuilder.SQL = "SELECT HID FROM [Disabilities]"
        ' The filter matches on PersonID, and sorting by DisOrder means the IDs are added in that
        ' order.
        oSQLBuilder.AddItem("PersonID = " & _iPersonID)
        oSQLBuilder.Order = "DisOrder"
        Return [Collect](oSQLBuilder.SQL)

    End Function

    Private Function [Collect](_SQL As String) As Boolean
        Dim oDataSet As New DataSet
        Dim bIsSuccess As Boolean = False
        Dim rResult As DataTableReader = Nothing

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)
            ' Only the first table of the result is read.
            rResult = oDataSet.Tables(0).CreateDataReader
            While rResult.Read()
                ' Rows whose HID is null are skipped rather than added.
                If IsDBNull(rResult("HID")) = False Then
                    AddID(rResult("HID"))
                End If
            End While

            rResult.Close()
            bIsSuccess = True

        Catch ex As Exception
            If IsNothing(rResult) = False Then
                rResult.Close()
            End If
            Throw ex
        End Try

        ' This is True whenever it is reached, because any failure is rethrown above instead of
        ' returning False.
        Return bIsSuccess

    End Function


End Class
