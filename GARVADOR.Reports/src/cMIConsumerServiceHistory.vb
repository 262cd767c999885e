' Maps one row of the ConsumerServiceHistory table to an object with change tracking and an
' optimistic concurrency check. Property setters record each changed value in m_UpdateHash under
' its column name and raise a matching event. Update turns those entries into an UPDATE statement,
' Add inserts all fields, and Delete removes the row by ID. Load, Add and Update store a hash of
' ToString as the original state. Before writing, Update reloads the row into a second instance
' and compares the two hashes.
Imports System.Text
Imports System.Environment
Imports fenvibex.DataTools

Public Class cMIConsumerServiceHistory
    Implements IDatabaseObject

#Region "private members"
    ''' <summary>
    ''' Hash of the ToString text, taken after a successful Load, Add or Update and reset to 0 by
    ''' Clear. Update compares a fresh reload's hash against it.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

        ''' <summary>
        ''' Set only by Load, Add and Clear, since ID has no setter. A value of 0 means no row has
        ''' been loaded or inserted.
        ''' </summary>
        Private m_iID As Integer = 0
        Private m_iReportID As Integer = 0
        Private m_iStateServiceID As Integer = 0
        Private m_iPriorityServiceAreaID As Integer = 0
        Private m_iHours As Integer = 0
        Private m_iIndividuals As Integer = 0


        Private m_oDataClient As CDataClientBase
#End Region

#Region "public properties"
        Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
            Get
                Return ID
            End Get
        End Property

        ''' <summary>
        ''' The ID is saved first because Clear zeroes it. An object with ID 0 is left untouched.
        ''' </summary>
        Public Sub ReLoad() Implements IDatabaseObject.ReLoad
            If ID <> 0 Then
                Dim _ID As Integer = ID
                Clear()
                Load(_ID)
            End If
        End Sub

        ''' <summary>
        ''' Hashes the ToString text, so instances with equal field values give equal codes. Update
        ''' relies on this to compare a reloaded copy with m_OriginalHashCode.
        ''' </summary>
        Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
            Return ToString.GetHashCode
        End Function

        #Region "events"
        Public Event ReportIDChanged As EventHandler
        Public Event StateServiceIDChanged As EventHandler
        Public Event PriorityServiceAreaIDChanged As EventHandler
        Public Event HoursChanged As EventHandler
        Public Event IndividualsChanged As EventHandler

        #End Region
        #Region "mutable properties"


            Public ReadOnly Property ID() As Integer
            Get
                Return m_iID
            End Get
        End Property

            Public Property ReportID() As Integer
            Get
                Return m_iReportID
            End Get
            Set(value As Integer)
                ' Only a real change is tracked. The key is the column name that Update writes
                ' into SQL, and repeated sets keep only the latest value. The other four setters
                ' follow the same pattern.
                If m_iReportID <> value Then
                    m_iReportID = value
                    If m_UpdateHash.ContainsKey("ReportID") = True Then
                        m_UpdateHash("ReportID") = m_iReportID
                    Else
                        m_UpdateHash.Add("ReportID", m_iReportID)
                    End If
                    RaiseEvent ReportIDChanged(Me, New EventArgs)
                End If
            End Set
            End Property

            Public Property StateServiceID() As Integer
            Get
                Return m_iStateServiceID
            End Get
            Set(value As Integer)
                If m_iStateServiceID <> value Then
                    m_iStateServiceID = value
                    If m_UpdateHash.ContainsKey("StateServiceID") = True Then
                        m_UpdateHash("StateServiceID") = m_iStateServiceID
                    Else
                        m_UpdateHash.Add("StateServiceID", m_iStateServiceID)
                    End If
                    RaiseEvent StateServiceIDChanged(Me, New EventArgs)
                End If
            End Set
            End Property

            Public Property PriorityServiceAreaID() As Integer
            Get
                Return m_iPriorityServiceAreaID
            End Get
            Set(value As Integer)
                If m_iPriorityServiceAreaID <> value Then
                    m_iPriorityServiceAreaID = value
                    If m_UpdateHash.ContainsKey("PriorityServiceAreaID") = True Then
                        m_UpdateHash("PriorityServiceAreaID") = m_iPriorityServiceAreaID
                    Else
                        m_UpdateHash.Add("PriorityServiceAreaID", m_iPriorityServiceAreaID)
                    End If
                    RaiseEvent PriorityServiceAreaIDChanged(Me, New EventArgs)
                End If
            End Set
            End Property

            Public Property Hours() As Integer
            Get
                Return m_iHours
            End Get
            Set(value As Integer)
                If m_iHours <> value Then
                    m_iHours = value
                    If m_UpdateHash.ContainsKey("Hours") = True Then
                        m_UpdateHash("Hours") = m_iHours
                    Else
                        m_UpdateHash.Add("Hours", m_iHours)
                    End If
                    RaiseEvent HoursChanged(Me, New EventArgs)
                End If
            End Set
            End Property

            Public Property Individuals() As Integer
            Get
                Return m_iIndividuals
            End Get
            Set(value As Integer)
                If m_iIndividuals <> value Then
                    m_iIndividuals = value
                    If m_UpdateHash.ContainsKey("Individuals") = True Then
                        m_UpdateHash("Individuals") = m_iIndividuals
                    Else
                        m_UpdateHash.Add("Individuals", m_iIndividuals)
                    End If
                    RaiseEvent IndividualsChanged(Me, New EventArgs)
                End If
            End Set
            End Property


#End Region

#End Region

    ''' <summary>
    ''' Pending changes, keyed by column name and holding the new value. HasChanges is true whenever
    ''' it has any entry.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True after construction, Clear and Delete; False after a successful Load, Update or Add.
    ''' </summary>
    Private m_bIsNew As Boolean

    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' Property return true if this object has been modified.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count <> 0
        End Get
    End Property

#Region "constructors"

    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsNew = True
    End Sub

#End Region

#Region "public methods"
    Public Function Load(ByVal _ID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim blnSuccess As Boolean = False
        Dim sSQL As String
        Dim reader As IDataReader = Nothing
        Try
            ' Clearing first means a missing row leaves the object empty with IsNew True, and the
            ' method returns False.
            Clear()
            sSQL = "SELECT * FROM [ConsumerServiceHistory] WHERE ID = " & _ID
            reader = m_oDataClient.ExecuteReader(sSQL)
            If reader.Read Then
        ' Assigning through the setters fills m_UpdateHash and raises the changed events, so the
        ' hash is cleared below to mark the loaded values as unchanged. A NULL column keeps its
        ' cleared value of 0.
        If Not IsDBNull(reader.Item("ID")) Then m_iID = CInt(reader.Item("ID"))
		        If Not IsDBNull(reader.Item("ReportID")) Then ReportID = CInt(reader.Item("ReportID"))
		        If Not IsDBNull(reader.Item("StateServiceID")) Then StateServiceID = CInt(reader.Item("StateServiceID"))
		        If Not IsDBNull(reader.Item("PriorityServiceAreaID")) Then PriorityServiceAreaID = CInt(reader.Item("PriorityServiceAreaID"))
		        If Not IsDBNull(reader.Item("Hours")) Then Hours = CInt(reader.Item("Hours"))
		        If Not IsDBNull(reader.Item("Individuals")) Then Individuals = CInt(reader.Item("Individuals"))
		
                m_UpdateHash.Clear()
                ' This snapshot is what Update later compares against.
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False
                blnSuccess = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
            reader = Nothing
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Returns a string that represents the object.
    ''' </summary>
    ''' <returns>String</returns>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        ' Every field goes into this text, so it also serves as the input for GetHashCode and the
        ' concurrency snapshot. Adding a field here changes that comparison.
        Dim oTemp As New StringBuilder("GARVADOR.Core::cMIConsumerServiceHistory" & NewLine)
        oTemp.Append("ID: " & ID & NewLine)
        oTemp.Append("ReportID: " & ReportID & NewLine)
        oTemp.Append("StateServiceID: " & StateServiceID & NewLine)
        oTemp.Append("PriorityServiceAreaID: " & PriorityServiceAreaID & NewLine)
        oTemp.Append("Hours: " & Hours & NewLine)
        oTemp.Append("Individuals: " & Individuals & NewLine)
    
        Return oTemp.ToString
    End Function

    ''' <summary>
    ''' Clears all of the properties.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        ' Writes the fields directly rather than through the setters, so no changed events fire
        ' and nothing is recorded as pending.
        If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()
        m_OriginalHashCode = 0

        m_iID = 0
        m_iReportID = 0
        m_iStateServiceID = 0
        m_iPriorityServiceAreaID = 0
        m_iHours = 0
        m_iIndividuals = 0
    
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Update current record in database.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim blnSuccess As Boolean = False
        ' With no pending changes, nothing is sent to the database and False is returned.
        If HasChanges Then
            If CheckForDifferences Then
                ' Reloads the stored row into a separate instance. If another client has changed
                ' it since this object's snapshot, the ToString hashes differ and the update is
                ' refused.
                Dim oTest As New cMIConsumerServiceHistory(m_oDataClient)
                oTest.Load(ID)
                If oTest.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException
                End If
            End If
            Try
                Dim thisUpdate As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
                Dim sSQL As String

                sSQL = "UPDATE [ConsumerServiceHistory] SET "
                While thisUpdate.MoveNext()
                    ' Every value the setters store is an Integer, so this numeric branch is the
                    ' one taken. For example, pending {Hours: 3} builds "UPDATE
                    ' [ConsumerServiceHistory] SET Hours = 3, ".
                    If IsNumeric(thisUpdate.Value) Then
                        sSQL &= thisUpdate.Key & " = " & thisUpdate.Value & ", "
                    ElseIf IsDate(thisUpdate.Value) Then
                        If thisUpdate.Value = Nothing OrElse thisUpdate.Value = # 1/1/0001 12:00:00 AM # Then
                            sSQL &= thisUpdate.Key & " = null, "
                        Else
                            sSQL &= thisUpdate.Key & " = " & m_oDataClient.FormatDate(thisUpdate.Value) & ", "
                        End If
                    ElseIf (TypeOf thisUpdate.Key Is String AndAlso thisUpdate.Key = "Notes" AndAlso TypeOf thisUpdate.Value Is String AndAlso thisUpdate.Value = "") OrElse (TypeOf thisUpdate.Value Is String AndAlso thisUpdate.Value = String.Empty) Then
                        sSQL &= thisUpdate.Key & " = null, "
                    Else
                        sSQL &= thisUpdate.Key & " = " & CDataClientBase.Quote(thisUpdate.Value) & ", "
                    End If
                End While
                ' Drops the final ", ", so the example becomes "... SET Hours = 3 WHERE ID=7" for
                ' ID 7. Hashtable order is not fixed, so the column order in the SET list can
                ' vary.
                sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                sSQL &= " WHERE ID=" & m_iID
                m_oDataClient.ExecuteNonQuery(sSQL)

                ' Once written, the current values become the new snapshot for the next
                ' concurrency check.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False
                blnSuccess = True
            Catch ex As Exception
                Throw ex
            End Try
        End If
        Return blnSuccess
    End Function

    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim blnSuccess As Boolean = False
        Try
            ' Only the row is removed. The ID and field values stay in memory, and IsNew is set
            ' back to True.
            Dim sSQL As String = "DELETE FROM [ConsumerServiceHistory] WHERE ID = " & m_iID
            m_oDataClient.ExecuteNonQuery(sSQL)
            m_bIsNew = True
            blnSuccess = True
        Catch ex As Exception
            Throw ex
        End Try
        Return blnSuccess
    End Function

    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim blnSuccess As Boolean = False
        Try
            Dim sSQL As String = "INSERT INTO [ConsumerServiceHistory] (ReportID, StateServiceID, PriorityServiceAreaID, Hours, Individuals, "
            ' Strips the trailing ", " from the column list before the VALUES clause opens.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ") VALUES ("
            ' A field equal to 0 is written as Null, so 0 is never stored as a real value. For
            ' ReportID 12, Hours 4 and the rest 0, the result is "VALUES (12, Null, Null, 4,
            ' Null)".
            sSQL &= IIf(m_iReportID <> 0, m_iReportID, "Null") & ", "
            sSQL &= IIf(m_iStateServiceID <> 0, m_iStateServiceID, "Null") & ", "
            sSQL &= IIf(m_iPriorityServiceAreaID <> 0, m_iPriorityServiceAreaID, "Null") & ", "

            sSQL &= IIf(m_iHours <> 0, m_iHours, "Null") & ", "
            sSQL &= IIf(m_iIndividuals <> 0, m_iIndividuals, "Null") & ", "
            sSQL &= ""

            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ")"
            ' The new ID is read back with the insert, so another client's new row is never
            ' taken for it.
            m_iID = m_oDataClient.ExecuteInsert(sSQL)

            ' The object now mirrors a stored row, so pending changes are dropped and a new
            ' snapshot is taken.
            m_bIsNew = False

            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString.GetHashCode
            blnSuccess = True
        Catch ex As Exception
            Throw ex
        End Try
        Return blnSuccess
    End Function


#End Region


End Class
