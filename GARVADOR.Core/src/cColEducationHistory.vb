' Gathers the IDs of one person's education history records and turns each ID into a
' cEducationHistory object. CollectByPersonID builds a query for HID values filtered by PersonID
' and ordered by EducationLevelID. Collect runs that query through the data client and adds each
' HID to the collection. LoadObject creates an item with the data client and replica flag given to
' the constructor, then loads it by ID.
Imports fenvibex.DataTools

Public Class cColEducationHistory
    Inherits fenvibex.DataTools.CollectionOnDemand(Of cEducationHistory)
    Private m_bIsReplica As Boolean
    Private m_oDataClient As CDataClientBase
#Region "Overrides"

    Protected Overrides Function LoadObject(ByVal id As Integer) As GARVADOR.Core.cEducationHistory
        ' Every loaded item shares the collection's data client and replica flag.
        Dim obj As New cEducationHistory(m_oDataClient, m_bIsReplica, 0, 0)
        obj.Load(id)
        Return obj
    End Function


#End Region

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bisReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub
    Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
        Dim dbSQL As CBuildSQL
        dbSQL = New CBuildSQL

        dbSQL.SQL = "SELECT HID FROM [Education History] "
        ' The ID is an Integer, so the filter text holds only digits, for example PersonID = 42.
        dbSQL.AddItem("PersonID = " & _iPersonID)
        dbSQL.Order = "EducationLevelID ASC"

        Return Collect(dbSQL.SQL)
    End Function
    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim ds As New DataSet
        Dim rsData As DataTableReader = Nothing

        ' Any exception is rethrown after the reader closes, so a call that returns always returns
        ' True.
        Collect = False
        Try

            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            rsData = ds.Tables(0).CreateDataReader()

            While rsData.Read
                Me.AddID(CInt(rsData("HID")))
            End While
            rsData.Close()
            Collect = True
        Catch ex As Exception
            If Not IsNothing(rsData) Then
                rsData.Close()
            End If
            Throw ex
        Finally
            ' This runs on both success and failure, so the DataSet is disposed either way.
            ds.Dispose()
        End Try

    End Function

End Class
