' Gathers the InventoryNumber keys of inventory rows into a CollectionOnDemand, and builds a full
' cInventory from a key through LoadObject. The data client given to the constructor is shared by
' the key query and by every record load. CollectALL composes the query with CBuildSQL, and
' Collect runs it and passes each key to AddID.
Imports fenvibex.DataTools

Public Class cColInventory
    Inherits CollectionOnDemand(Of cInventory)
    Private m_oDataClient As CDataClientBase

    Protected Overrides Function LoadObject(ByVal id As Integer) As cInventory
        Dim oInv As New cInventory(m_oDataClient)
        oInv.Load(id)

        Return oInv
    End Function

    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Public Function CollectALL() As Boolean
        Dim oBuilder As CBuildSQL = New CBuildSQL
        oBuilder.SQL = "SELECT InventoryNumber FROM [Inventory] "
        oBuilder.Order = "Description"
        Return Collect(oBuilder.SQL)
    End Function

    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim oDataSet As New DataSet
        Dim oTableReader As DataTableReader = Nothing
        Dim bResult As Boolean = False

        Try
            ' Fill places the result set in the DataSet's first table, which is read next by index
            ' 0.
            m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)

            oTableReader = oDataSet.Tables(0).CreateDataReader
            With oTableReader
                Do While .Read
                    AddID(CType(.Item("InventoryNumber"), Integer))
                Loop
                .Close()
            End With
            bResult = True

        Catch ex As Exception
            If IsNothing(oTableReader) = False Then
                ' The reader is closed here before rethrowing, and the DataSet is disposed in
                ' Finally on either path.
                oTableReader.Close()
            End If
            Throw ex
        Finally
            oDataSet.Dispose()
        End Try
        Return bResult
    End Function

End Class
