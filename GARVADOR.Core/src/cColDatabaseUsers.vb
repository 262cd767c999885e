Imports fenvibex.DataTools

Public Class cColDatabaseUsers
    
    Inherits SortableDatabaseCollection(Of cDatabaseUser)

    
    Private m_oDataClient As CDataClientBase

    Protected Overrides Function LoadObject(id As Integer) As cDatabaseUser

        LoadObject = New cDatabaseUser(m_oDataClient)
        LoadObject.Load(id)

    End Function

    
    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Public Function CollectALL() As Boolean

        Dim oBuildSQL As New CBuildSQL

        oBuildSQL.SQL = "SELECT UserID FROM [Database Users] "

        'Populate the collection with the result of the SQL statement
        CollectALL = Collect(oBuildSQL.SQL)

    End Function

    
    ''' <summary>
    ''' Adds to any items already held without clearing them. It returns True or throws. An
    ''' empty table adds nothing and still returns True.
    ''' </summary>
    Private Function Collect(ByVal _SQL As String) As Boolean
        
        Dim objDs As New DataSet
        Dim objDr As DataTableReader = Nothing
        Dim blnResult As Boolean = False

        Try

            'retrieve the data 
            m_oDataClient.DataAdapter(_SQL).Fill(objDs)

            ''create a datareader over the data
            objDr = objDs.Tables(0).CreateDataReader

            'Loop through each item returned by the sql statement and create a new user
            Do While objDr.Read

                ' Each row runs its own Load through the shared data client. A DBNull UserID
                ' makes CType throw, which ends the load partway.
                Me.Add(LoadObject(CType(objDr.Item("UserID"), Integer)))
            Loop

            objDr.Close()
            ' Set to Nothing so the Finally block does not close the reader a second time.
            objDr = Nothing

            blnResult = True

        Catch objException As Exception
            Throw objException
        Finally
            If objDr IsNot Nothing Then
                objDr.Close()
            End If
            objDs.Dispose()
        End Try

        'return the result
        Return blnResult

    End Function
End Class
