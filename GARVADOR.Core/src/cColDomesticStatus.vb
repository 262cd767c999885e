''' <summary>
''' Gathers a person's domestic status history entries as IDs and builds each entry's object from
''' its ID. CollectByPersonID builds the query, and Collect runs it and passes each returned HID to
''' AddID. LoadObject later turns one ID into a loaded cDomesticStatus, using the data client and
''' replica flag stored by the constructor.
''' </summary>
Public Class cColDomesticStatus
    Inherits Fenvibex.DataTools.CollectionOnDemand(Of cDomesticStatus)

    Dim m_bIsReplica As Boolean
    Dim m_oDataClient As Fenvibex.DataTools.CDataClientBase


    ''' <summary>
    ''' Each entry shares the collection's data client and replica flag.
    ''' </summary>
    Protected Overrides Function LoadObject(id As Integer) As cDomesticStatus

        Dim Status As New cDomesticStatus(m_oDataClient, m_bIsReplica)
        Status.Load(id)
        Return Status

    End Function
    Public Sub New(ByRef _oDataClient As Fenvibex.DataTools.CDataClientBase, ByRef _bisReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub
    Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
        '----------------------------------------------------------------------------------
        'Collect ALL domestic status history items for a given person
        '---------------------------------------------------------------------------------- 

        Dim oBuilder As New Fenvibex.DataTools.CBuildSQL

        oBuilder.SQL = "SELECT HID FROM [Domestic Status History] "
        oBuilder.AddItem("PersonID = " & _iPersonID)
        ' Ascending StatusID order sets the order in which IDs are added.
        oBuilder.Order = "StatusID ASC"

        Return Collect(oBuilder.SQL)

    End Function
    Private Function Collect(ByVal _SQL As String) As Boolean

        Dim ds As New DataSet
        Dim dt As DataTableReader = Nothing

        Try
            'load the history IDs returned by the provided SQL
            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            dt = ds.Tables(0).CreateDataReader
            ' When the query returns no rows, no IDs are added and the method still returns True.
            While dt.Read
                AddID(CInt(dt.Item("HID")))
            End While
            dt.Close()
            Return True
        Catch e As Exception
            ' The reader is closed before rethrowing, and Finally disposes the DataSet on both
            ' paths.
            If Not IsNothing(dt) Then dt.Close()
            Throw e
        Finally
            ds.Dispose()
        End Try

    End Function

End Class
