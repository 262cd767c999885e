Public Class cColCommunityGoalHistory
    Inherits fenvibex.DataTools.CollectionOnDemand(Of cCommunityGoalHistory)

#Region " Properties "

    Private m_oDataClient As fenvibex.DataTools.CDataClientBase
    Private m_bIsReplica As Boolean = False
#End Region

#Region " Constructor "

    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, _
                    ByVal _IsReplica As Boolean)

        m_bIsReplica = _IsReplica
        m_oDataClient = _oDataClient
    End Sub

#End Region

#Region " Methods: Collect Data "
    ''' <summary>
    ''' The required ID function which loads a single instance of a cCommunityGoalHistory object based on an ID.
    ''' </summary>
    ''' <param name="id">ID for the object to retrieve and assign to an item in the Collection</param>
    ''' <returns>A cCommunityGoalHistory object</returns>
    Protected Overrides Function LoadObject(ByVal id As Integer) As cCommunityGoalHistory
        Dim oCommunityGoalHistory As cCommunityGoalHistory = New cCommunityGoalHistory(m_oDataClient, m_bIsReplica, 0)
        oCommunityGoalHistory.Load(id)
        Return oCommunityGoalHistory
    End Function

    Public Function CollectAll() As Boolean
        Dim oSQLBuilder As New fenvibex.DataTools.CBuildSQL
        ' IDs are added in GoalName order.
        oSQLBuilder.SQL = "SELECT [HID] FROM [Community Goal History] Order by GoalName"
        Return Collect(oSQLBuilder.SQL)
    End Function

    ''' <summary>
    ''' Collects community goal history records active within a period, limited to their parent grant if supplied
    ''' </summary>
    ''' <param name="_dStartDate">Start of the period</param>
    ''' <param name="_dEndDate">End of the period</param>
    ''' <param name="_GrantID">ID of the parent grant, or 0 for all grants</param>
    ''' <returns>True if the collection succeeded</returns>
    Public Function CollectByPeriod(_dStartDate As DateTime, _dEndDate As DateTime, Optional _GrantID As Integer = 0) As Boolean
        ' Picks records that start within the period, finish within it, or started before it and
        ' have no finish date. The start date is inclusive and the end date exclusive, so a period
        ' from 1 Jan to 1 Feb covers all of January but not 1 Feb.
        Dim sSQL As String = "SELECT HID FROM [Community Goal History] WHERE " & _
                            "((GoalStartDate>=" & m_oDataClient.FormatDate(_dStartDate, False) & _
                            " AND GoalStartDate<" & m_oDataClient.FormatDate(_dEndDate, False) & ")" & _
                            " OR (GoalFinishDate>=" & m_oDataClient.FormatDate(_dStartDate, False) & _
                            " AND GoalFinishDate < " & m_oDataClient.FormatDate(_dEndDate, False) & ")" & _
                            " OR (GoalStartDate<" & m_oDataClient.FormatDate(_dStartDate, False) & _
                            " AND GoalFinishDate Is NULL))"
        ' A GrantID of 0 means all grants. The grant condition follows the bracketed OR group, so
        ' it limits all three date cases.
        If _GrantID <> 0 Then
            sSQL += " AND GrantID = " & _GrantID.ToString()
        End If
        Return Collect(sSQL)
    End Function


    ''' <summary>
    ''' Collects a set of community goal history records based on a particular SQL statement.
    ''' </summary>
    ''' <param name="_SQL">The SQL statement to execute in collecting a set of community goal history records.
    ''' The SQL *must* return the field [HID] as the first field in the SQL statement.</param>
    ''' <returns>True if the collection succeeded</returns>
    Private Function Collect(_SQL As String) As Boolean
        Dim oDataSet As DataSet = New DataSet
        Dim oReader As DataTableReader = Nothing
        Dim bReturn As Boolean = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)
            ' Each row is read by column position, so the key column must come first.
            If oDataSet.Tables(0).Columns(0).ColumnName <> "HID" Then
                Throw New System.Exception("In collecting records for a CollectionOnDemand(Of cCommunityGoalHistory), " & _
                                           "the primary key [HID] must be the first field found in the result set.")
            End If

            oReader = oDataSet.Tables(0).CreateDataReader

            While oReader.Read
                ' Each ID is passed to AddID, and the record itself is loaded only when it is
                ' used.
                AddID(CInt(oReader(0)))
            End While

            oReader.Close()
            ' Failures are rethrown, so this function returns True or throws and never returns
            ' False.
            bReturn = True
        Catch ex As System.Exception
            If Not IsNothing(oReader) Then oReader.Close()
            Throw ex
        Finally
            oDataSet.Dispose()
        End Try

        Return bReturn
    End Function

#End Region

End Class
