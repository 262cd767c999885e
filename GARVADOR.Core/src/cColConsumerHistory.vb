' Builds collections of consumer history records by selecting their HID values from the [Consumer
' History] table. Each public Collect method composes a filtered query with cBuildSQL and passes
' it to the private Collect, which fills a DataSet and adds each HID to the base collection
' through AddID. Full records are built only through LoadObject, which creates a cConsumerHistory
' using the data client and replica flag stored by the constructor.
Imports GARVADOR.Core.Constants
Imports fenvibex.DataTools

Public Class cColConsumerHistory
    Inherits fenvibex.DataTools.CollectionOnDemand(Of cConsumerHistory)
    Private m_bIsReplica As Boolean
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase

    ''' <summary>
    ''' Creates and loads one record for the given HID, passing on this collection's data client and
    ''' replica flag so it reads from the same source.
    ''' </summary>
    Protected Overrides Function LoadObject(id As Integer) As cConsumerHistory
        Dim theObj As New cConsumerHistory(m_oDataClient, m_bIsReplica)
        theObj.Load(id)
        Return theObj
    End Function

    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase,
        ByRef _bisReplica As Boolean)
        ' Pass in the type of data connection
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica

    End Sub


    ''' <summary>
    ''' Collects personID consumer history records
    ''' </summary>
    ''' <param name="_iPersonID">personid requested</param>
    Public Function CollectByPersonID(_iPersonID As Integer) As Boolean
        Dim oBuildSQL As cBuildSQL = New cBuildSQL
        oBuildSQL.SQL = "SELECT HID FROM [Consumer History] "
        oBuildSQL.AddItem("PersonID = " & _iPersonID)
        oBuildSQL.Order = "Date ASC"
        Return Collect(oBuildSQL.SQL)
    End Function

    Public Function CollectByHistoryCodeDuringPeriod(_iHistoryCode As HistoryCodes, _dBegDate As Date, _dEndDate As Date, Optional _bDistinct As Boolean = False) As Boolean
        Dim oBuildSQL As cBuildSQL = New cBuildSQL
        If _bDistinct Then
            oBuildSQL.SQL = "SELECT DISTINCT HID FROM [Consumer History] "
        Else : oBuildSQL.SQL = "SELECT HID FROM [Consumer History] "
        End If
        oBuildSQL.AddItem("HistoryCodeID=" & _iHistoryCode)
        ' Begin date is inclusive and end date exclusive, so two periods that share a boundary
        ' date never both include a record dated on that boundary.
        oBuildSQL.AddItem("Date>=" & m_oDataClient.FormatDate(_dBegDate, False))
        oBuildSQL.AddItem("Date<" & m_oDataClient.FormatDate(_dEndDate, False))
        Return Collect(oBuildSQL.SQL)
    End Function

    Public Function CollectGroupCaseNotes(_ForDate As Date, _StaffUserID As Integer) As Boolean
        Dim oBuildSQL As cBuildSQL = New cBuildSQL
        oBuildSQL.SQL = "SELECT HID FROM [Consumer History] "
        oBuildSQL.AddItem("HistoryCodeID=" & Constants.HistoryCodes.GeneralCaseNote)
        oBuildSQL.AddItem("Date = " & m_oDataClient.FormatDate(_ForDate, False))
        oBuildSQL.AddItem("UserID = " & _StaffUserID)
        Return Collect(oBuildSQL.SQL)
    End Function

    Private Function Collect(_SQL As String) As Boolean
        Dim oDs As DataSet = New DataSet
        Dim oDataReader As DataTableReader = Nothing
        Collect = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oDs)
            oDataReader = oDs.Tables(0).CreateDataReader

            ' Every returned row adds its HID, so a query with no matches still returns True and
            ' adds nothing.
            While oDataReader.Read
                AddID(CInt(oDataReader("HID")))
            End While
            oDataReader.Close()
            Return True
        Catch expt As Exception
            ' The reader is still Nothing if Fill or table access failed before it was created, so
            ' it is closed only when it exists before the error is rethrown.
            If Not IsNothing(oDataReader) Then
                oDataReader.Close()
            End If
            Throw expt
        Finally
            oDs.Dispose()
        End Try
    End Function

End Class
