' A collection of receiver objects. LoadObject turns a database id into an item by building it on
' the stored data client and calling its Load.
Imports fenvibex.DataTools

Public Class cColRDURecievers
    Inherits SortableDatabaseCollection(Of cRDUReciever)


    Private m_oDataClient As CDataClientBase
    Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub


    Protected Overrides Function LoadObject(ByVal id As Integer) As GARVADOR.Core.cRDUReciever
        Dim oItem As New cRDUReciever(m_oDataClient)
        oItem.Load(id)
        Return oItem
    End Function

End Class
