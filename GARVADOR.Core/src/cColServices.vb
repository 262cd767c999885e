' Loads every service in the Services table into this collection. CollectALL supplies the query.
' Collect fills a DataSet through the data client and adds one loaded service for each ServiceID
' row.
Imports fenvibex.DataTools

Public Class cColServices
    Inherits SortableDatabaseCollection(Of cService)

    Private m_oDataClient As CDataClientBase

    Protected Overrides Function LoadObject(ByVal id As Integer) As cService
        Dim oItem As New cService(m_oDataClient)
        oItem.Load(id)
        Return oItem
    End Function

    Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Public Function CollectALL() As Boolean
        Dim oP As New CBuildSQL
        oP.SQL = "SELECT ServiceID FROM [Services]"
        Return Collect(oP.SQL)
    End Function

    ''' <summary>
    ''' Returns True once all rows have been added. Errors reach the caller as exceptions.
    ''' </summary>
    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim dS As New DataSet()
        Dim oRdr As DataTableReader = Nothing
        Dim bRTN As Boolean = False
        Try
            m_oDataClient.DataAdapter(_SQL).Fill(dS)
            oRdr = dS.Tables(0).CreateDataReader
            While oRdr.Read
                ' Each row's ServiceID goes through LoadObject, so every service is built and
                ' loaded on its own.
                Me.Add(LoadObject(CInt(oRdr("ServiceID"))))
            End While
            oRdr.Close()
            oRdr = Nothing
            bRTN = True

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is still open here only if the loop failed, because the success path has
            ' already closed it and set it to Nothing.
            If Not oRdr Is Nothing Then
                oRdr.Close()
            End If
            ' The DataSet is disposed whether or not the fill succeeded.
            dS.Dispose()
        End Try

        Return bRTN
    End Function

End Class
