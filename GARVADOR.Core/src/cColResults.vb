' Holds the results of one receiving document. It takes its data client from that document, so
' every loaded result is built with both.
Imports fenvibex.DataTools


Public Class cColResults
    Inherits SortableDatabaseCollection(Of cResult)

    Private m_oDataClient As CDataClientBase
    Private m_oRecievingDocument As cRecievingDocument

    Sub New(ByRef _oRecievingDoc As cRecievingDocument)
        m_oDataClient = _oRecievingDoc.DataClient
        m_oRecievingDocument = _oRecievingDoc
    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of the items' result type ids. For example, types 3 and 7 give
    ''' "3,7", and an empty collection gives an empty string.
    ''' </summary>
    Public ReadOnly Property ResultTypeIDSubSQL() As String
        Get
            Dim oI As cResult
            Dim sSQL As String = String.Empty
            For Each oI In Me
                If Len(sSQL) > 0 Then
                    sSQL &= ","
                End If
                sSQL &= CStr(oI.ResultTypeID)
            Next
            Return sSQL
        End Get

    End Property

    Protected Overrides Function LoadObject(ByVal id As Integer) As cResult
        Dim oItem As New cResult(m_oDataClient, m_oRecievingDocument)
        oItem.Load(id)
        Return oItem
    End Function

    ''' <summary>
    ''' The enum is converted to its integer value, so the base Exists looks up by that number.
    ''' </summary>
    Public Function Exists(ByVal ResultTypeID As enumResultType) As Boolean
        Return MyBase.Exists(CInt(ResultTypeID))
    End Function

    ''' <summary>
    ''' Passes the integer value of the result type to Item.
    ''' </summary>
    Public Function Results(ByVal resultTypeID As enumResultType) As cResult
        Return Me.Item(CInt(resultTypeID))
    End Function


End Class
