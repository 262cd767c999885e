' Creates new sent and receiving document records and saves them. Each record is built on the data
' client given at construction, so both kinds share it.
Imports fenvibex.DataTools

Public Class cBatch

    Private m_oDataClient As CDataClientBase
    Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Public Function CreateSentDocument(ByVal ServiceID As Integer) As cSentDocument
        Dim o As New cSentDocument(m_oDataClient)
        o.ServiceID = ServiceID
        Dim b As Boolean = o.Save()
        ' If the save fails, the method returns Nothing, so callers must check the result before
        ' using it.
        If Not b Then
            Return Nothing
        End If
        o.ServiceID = ServiceID

        Return o
    End Function

    Public Function CreateRecievingDocument(ByVal _sentDocument As cSentDocument) As cRecievingDocument
        Dim oRec = New cRecievingDocument(m_oDataClient)
        ' SetSentDocument runs before Save, so whatever it sets on the record is present when the
        ' record is saved.
        oRec.SetSentDocument(_sentDocument)
        oRec.Save()
        Return oRec
    End Function

End Class
