' Gathers the IDs of ConsumerServiceHistory rows into an on-demand collection of
' cMIConsumerServiceHistory items. Each public Collect method builds a SELECT of the ID column,
' with an optional filter by report and priority service area. It hands the query to the private
' Collect, which registers each ID through AddID. Items are built only when LoadObject is asked
' for one ID.
Imports fenvibex.DataTools

Public Class cColMIConsumerServiceHistory
    Inherits CollectionOnDemand(Of cMIConsumerServiceHistory)

#Region "private members"

        ''' <summary>
        ''' Passed to every item that LoadObject creates, so all items query through this same
        ''' client.
        ''' </summary>
        Private m_oDataClient As CDataClientBase

#End Region

#Region "constructors"

        Public Sub New(ByRef _oDataClient As CDataClientBase)
            m_oDataClient = _oDataClient
        End Sub

#End Region

#Region "methods overrides"
        ''' <summary>
        ''' Builds a fresh item for one collected ID. If no row has that ID, Load returns False and
        ''' the item comes back with ID 0 and IsNew still True.
        ''' </summary>
        Protected Overrides Function LoadObject(ByVal id As Integer) As cMIConsumerServiceHistory
            Dim oThis As cMIConsumerServiceHistory = New cMIConsumerServiceHistory(m_oDataClient)
            oThis.Load(id)
            Return oThis
        End Function

#End Region

#Region "methods"
    Public Function CollectAll() As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT [ID] FROM [ConsumerServiceHistory]"
        Return Collect(oSQL.SQL)
    End Function

Public Function CollectbyReportId(_ReportID As Integer) As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT [ID] FROM [ConsumerServiceHistory] where ReportID=" & _ReportID
        Return Collect(oSQL.SQL)
    End Function

    Public Function CollectbyReportIdAndPriorityServiceAreaID(_ReportID As Integer, _PriorityServiceAreaID As Integer) As Boolean
        Dim oSQL As New CBuildSQL
        ' An ID of 0 or below matches rows whose area is NULL, which is how Add stores a zero
        ' PriorityServiceAreaID. For example, (3, 0) selects report 3's rows that have no area.
        If _PriorityServiceAreaID > 0 Then
            oSQL.SQL = "SELECT [ID] FROM [ConsumerServiceHistory] where ReportID=" & _ReportID & " And PriorityServiceAreaID =" & _PriorityServiceAreaID
        Else
            oSQL.SQL = "SELECT [ID] FROM [ConsumerServiceHistory] where ReportID=" & _ReportID & " And PriorityServiceAreaID is NULL"
        End If
        Return Collect(oSQL.SQL)
    End Function


    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim [set] As New DataSet
        Dim reader As DataTableReader = Nothing
        Dim blnSuccess As Boolean = False
        ' Returns True whenever it returns normally. On any failure the reader is closed and the
        ' exception is rethrown, and the DataSet is disposed on both paths.
        Try
            m_oDataClient.DataAdapter(_SQL).Fill([set])
            ' AddID takes column 0, so the query must list ID first; any other first column is
            ' rejected before a single ID is added.
            If [set].Tables(0).Columns(0).ColumnName <> "ID" Then
                Throw New Exception("In collecting records for a CollectionOnDemand(Of cMIConsumerServiceHistory), the primary key [ID] must be the first field found in the result set.")
            End If
            reader = [set].Tables(0).CreateDataReader
            While reader.Read
                AddID(reader(0))
            End While

            reader.Close()
            blnSuccess = True
        Catch ex As Exception
            If Not IsNothing(reader) Then reader.Close()
            Throw ex
        Finally
            [set].Dispose()
        End Try
        Return blnSuccess
    End Function

    
#End Region
End Class
