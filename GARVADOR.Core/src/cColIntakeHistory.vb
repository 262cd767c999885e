' Collects the HID keys of one person's intake history rows, ordered by start date, and builds
' each cIntakeHistory from its HID in LoadObject, using the data client and replica flag kept from
' the constructor.
Option Explicit On

Imports fenvibex.DataTools

Public Class cColIntakeHistory
	Inherits fenvibex.DataTools.CollectionOnDemand(Of cIntakeHistory)

	Private m_oDataClient As CDataClientBase
	Private m_bIsReplica As Boolean

#Region " New "

	Public Sub New( ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean )
		MyBase.New()

		m_oDataClient = _oDataClient
		m_bIsReplica = _bIsReplica
	End Sub

#End Region

	Protected Overrides Function LoadObject( ByVal uniqueIdentifier As Integer ) As cIntakeHistory

		Dim oIntakeHistory As New cIntakeHistory( m_oDataClient, m_bIsReplica )
		oIntakeHistory.Load( uniqueIdentifier )

		Return oIntakeHistory

	End Function

#Region " Collect "

	Public Function CollectByPersonID( ByVal _iPersonID As Integer ) As Boolean

		Dim oBuild As New CBuildSQL

		oBuild.SQL = "SELECT HID FROM [Intake History]"
		' The person ID is an Integer, so the filter text it adds is only digits.
		oBuild.AddItem( "PersonID = " & _iPersonID )

		oBuild.Order = "StartDate"

		Return Collect( oBuild.SQL )


	End Function

	''' <summary>
	''' Takes HID from the first returned table and skips null HIDs; it returns True after reading
	''' every row, and a failure closes the reader and rethrows instead of returning False.
	''' </summary>
	Private Function Collect( ByVal _SQL As String ) As Boolean

		Dim Dts As New DataSet
		Dim DataReader As DataTableReader = Nothing

		Collect = False
		Try
			m_oDataClient.DataAdapter( _SQL ).Fill( Dts )

			DataReader = Dts.Tables(0).CreateDataReader
			Do While DataReader.Read
				If Not IsDBNull( DataReader( "HID" ) ) Then
					Me.AddID( DataReader( "HID" ) )
				End If
			Loop

			DataReader.Close()
			Collect = True
		Catch exError As Exception
			If Not IsNothing( DataReader ) Then
				DataReader.Close()
			End If
			Throw exError
		End Try

	End Function

#End Region

End Class
