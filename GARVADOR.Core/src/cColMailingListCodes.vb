' Collects every MailingListID from [Mailing List Codes] into a CollectionOnDemand, and rebuilds a
' full cMailingListCodes from a key through LoadObject. Both use the data client given to the
' constructor. Collect fills a DataSet, requires the key to be the first column, and passes each
' value to AddID as an Int32.
Imports fenvibex.DataTools

Public Class cColMailingListCodes
    Inherits CollectionOnDemand(Of cMailingListCodes)
    Private m_oDataClient As CDataClientBase

    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub


    Protected Overrides Function LoadObject(ByVal id As Integer) As cMailingListCodes
        Dim oObject As New cMailingListCodes(m_oDataClient)
        oObject.Load(id)
        Return oObject
    End Function


    Public Function CollectAll() As Boolean
        Return Collect("SELECT [MailingListID] FROM [Mailing List Codes]")
    End Function


    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim oDataSet As New DataSet
        Dim oTableReader As DataTableReader = Nothing
        Dim bResult As Boolean = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)

            ' The loop below reads column 0 by position, so a query whose first column is another
            ' field throws instead of adding the wrong IDs.
            If oDataSet.Tables(0).Columns(0).ColumnName <> "MailingListID" Then
                Throw New Exception("In collecting records for a CollectionOnDemand(Of clsMailingListCodes), the primary key [MailingListID] must be the first field found in the result set.")
            End If

            oTableReader = oDataSet.Tables(0).CreateDataReader
            With oTableReader
                Do While .Read
                    ' Convert.ToInt32 accepts any numeric column type, but a DBNull key would
                    ' throw.
                    AddID(Convert.ToInt32(.Item(0)))
                Loop
            End With
            bResult = True
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally closes and disposes the reader on success or failure, so the Catch block
            ' needs no cleanup of its own.
            If oTableReader IsNot Nothing Then
                If Not oTableReader.IsClosed Then oTableReader.Close()
                oTableReader.Dispose()
            End If
            oDataSet.Dispose()
        End Try

        Return bResult

    End Function

End Class
