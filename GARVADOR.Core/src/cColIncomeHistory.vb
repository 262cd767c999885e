' Builds a lazily loaded collection of income history records. CollectByPersonID queries only the
' record IDs for one person, ordered by start date, and registers each ID. LoadObject later builds
' and loads a full record using the data client and replica flag captured by the constructor.
Imports fenvibex.DataTools

Public Class cColIncomeHistory
    Inherits CollectionOnDemand(Of cIncomeHistory)

    Private m_bIsReplica As Boolean
    Private m_oDataClient As CDataClientBase

    ''' <summary>
    ''' Each record built here shares this collection's data client and replica flag.
    ''' </summary>
    Protected Overrides Function LoadObject(id As Integer) As cIncomeHistory
        Dim temp As cIncomeHistory
        temp = New cIncomeHistory(m_oDataClient, m_bIsReplica)
        temp.Load(id)
        Return temp
    End Function

    Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bisReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub


    Public Function CollectByPersonID(_iPersonID As Integer) As Boolean
        Dim oSQL As fenvibex.DataTools.CBuildSQL

        oSQL = New CBuildSQL
        oSQL.SQL = "SELECT HID FROM [Income History] "
        oSQL.AddItem("PersonID = " & _iPersonID)
        oSQL.Order = "StartDate ASC"

        Return Collect(oSQL.SQL)
    End Function

    Private Function Collect(_SQL As String) As Boolean

        Dim ds As New DataSet
        Dim dr As DataTableReader = Nothing

        Try
            ' Only the first result table is read, and each HID value is converted with CInt.
            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            dr = ds.Tables(0).CreateDataReader

            Do While dr.Read()
                AddID(CInt(dr("HID")))
            Loop

            dr.Close()

            Return True

        Catch ex As Exception
            If Not IsNothing(dr) Then dr.Close()
            ' The reader is closed before rethrowing, and the dataset is still disposed in
            ' Finally.
            Throw ex
        Finally
            ds.Dispose()
        End Try

    End Function

End Class
