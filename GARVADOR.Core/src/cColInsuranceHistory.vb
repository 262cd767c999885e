''' <summary>
''' Collects the insurance history record IDs for one person and builds full records from them.
''' CollectByPersonID asks for HID values matching that person, ordered by date ascending. Collect
''' runs the query through the shared data client and adds each ID. LoadObject builds a
''' cInsuranceHistory with the same client and replica flag, then loads it by ID.
''' </summary>
Public Class cColInsuranceHistory
    Inherits fenvibex.DataTools.CollectionOnDemand(Of cInsuranceHistory)

    Private m_bIsReplica As Boolean
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase

    Protected Overrides Function LoadObject(ByVal id As Integer) As cInsuranceHistory
        Dim ret As New cInsuranceHistory(m_oDataClient, m_bIsReplica)
        ret.Load(id)
        Return ret
    End Function

    Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bisReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub

    Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
        Dim _SQL As New fenvibex.DataTools.CBuildSQL
        _SQL.SQL = "SELECT HID FROM [Insurance History] "
        _SQL.AddItem("PersonID = " & _iPersonID)
        _SQL.Order = "Date ASC"

        Return Collect(_SQL.SQL)

    End Function

    ''' <summary>
    ''' Returns True once every HID row is added; any failure closes the reader and rethrows, so
    ''' False is never returned.
    ''' </summary>
    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim Data As New DataSet
        Dim dr As DataTableReader = Nothing
        Dim RetValue As Boolean = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(Data)
            ' Only the first result table is read.
            dr = Data.Tables(0).CreateDataReader()

            Do While dr.Read()
                AddID(CInt(dr("HID")))
            Loop

            dr.Close()
            RetValue = True

        Catch ex As Exception
            If Not IsNothing(dr) Then
                dr.Close()
            End If
            Throw ex
        Finally
            Data.Dispose()
        End Try

        Return RetValue
    End Function

End Class
