''' <summary>
''' Holds employment history records as ids loaded on demand: CollectByPersonID queries one person's
''' HID keys ordered by FromDate, Collect adds each key through AddID, and LoadObject later builds
''' and loads a cEmploymentHistory per key with the constructor's data client and replica flag.
''' </summary>
Public Class cColEmploymentHistory
    Inherits fenvibex.DataTools.CollectionOnDemand(Of cEmploymentHistory)

    Private m_bIsReplica As Boolean
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase


    Protected Overrides Function LoadObject(id As Integer) As GARVADOR.Core.cEmploymentHistory
        Dim oEmploymentHistory As New cEmploymentHistory(m_oDataClient, m_bIsReplica)
        oEmploymentHistory.Load(id)
        Return oEmploymentHistory
    End Function

    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bisReplica As Boolean)
        MyBase.New()
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub

    Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
        Dim oSql As New fenvibex.DataTools.CBuildSQL

        oSql.SQL = "SELECT HID FROM [Employment History] "
        oSql.AddItem("PersonID = " & _iPersonID)

        oSql.Order = "FromDate ASC"

        Return Collect(oSql.SQL)

    End Function


    Private Function Collect(ByVal _SQL As String) As Boolean

        Dim oSet As New DataSet
        Dim oReader As DataTableReader = Nothing
        Dim bResult As Boolean = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oSet)
            oReader = oSet.Tables(0).CreateDataReader
            Do While oReader.Read()
                ' Only the key is read here; the full records load later through LoadObject.
                AddID(oReader("HID"))
            Loop
            oReader.Close()
            bResult = True
        Catch ex As Exception
            ' The reader is Nothing if the fill failed before it was created.
            If Not IsNothing(oReader) Then
                oReader.Close()
            End If
            Throw ex
        Finally
            oSet.Dispose()

        End Try
        ' True only after every row is added; failures propagate as exceptions instead of
        ' returning False.
        Return bResult
    End Function

End Class
