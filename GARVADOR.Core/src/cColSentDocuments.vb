' A collection of sent documents. LoadObject creates each item on the stored data client and fills
' it by id through Load.
Imports fenvibex.DataTools

Public Class cColSentDocuments
    Inherits SortableDatabaseCollection(Of cSentDocument)

    Private m_oDataClient As CDataClientBase

    Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Protected Overrides Function LoadObject(ByVal id As Integer) As cSentDocument
        Dim oItem As New cSentDocument(m_oDataClient)
        oItem.Load(id)
        Return oItem
    End Function

End Class
