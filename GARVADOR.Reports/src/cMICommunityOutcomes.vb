' Holds one row of the CommunityOutcomes table as integer counters and keeps it in step with the
' database through the data client passed to the constructor. Load fills the fields from a row;
' Add inserts them; Update writes back only the columns whose setters changed; Delete removes the
' row. Each setter records its column name and new value in a shared change table, which Update
' turns into the SET clause and which Load, Add and Update empty once the database matches. A
' ToString hash snapshot taken after each of those calls lets Update refuse to write when the
' stored row no longer matches that snapshot.
Imports System.Text
Imports fenvibex.DataTools

Public Class cMICommunityOutcomes
    Implements IDatabaseObject

#Region "Variables"
    ''' <summary>
    ''' Hash of the ToString text taken right after a successful Load, Add or Update; Update
    ''' compares a fresh load of the same row against it. Clear resets it to 0.
    ''' </summary>
    Dim m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Row key. Only Load and Add assign it, never through a setter, so it never enters the change
    ''' table and is never part of an UPDATE SET clause.
    ''' </summary>
    Private m_iID As Integer = 0
    Private m_iReportID As Integer = 0
    Private m_iAccessibility_ModifiedPlan As Integer = 0
    Private m_iAccessibility_ModifiedProgram As Integer = 0
    Private m_iAccessibility_Other As Integer = 0
    Private m_iAT_Total As Integer = 0
    Private m_iEducation_Total As Integer = 0
    Private m_iEmployment_EmployersEducated As Integer = 0
    Private m_iEmployment_EmployersProviding As Integer = 0
    Private m_iEmployment_Other As Integer = 0
    Private m_iHealthCare_Total As Integer = 0
    Private m_iHousing_Increased As Integer = 0
    Private m_iHousing_Other As Integer = 0
    Private m_iOngoingSupport_Total As Integer = 0
    Private m_iTransportation_ServiceExpandedGeo As Integer = 0
    Private m_iTransportation_ServiceHoursExpanded As Integer = 0
    Private m_iTransportation_ServiceIncreasedAccess As Integer = 0
    Private m_iTransportation_Other As Integer = 0
    Private m_iRelocation_Total As Integer = 0
    Private m_iRecreation_Total As Integer = 0
    Private m_iOther_Total As Integer = 0

    ''' <summary>
    ''' Runs every query; Update also hands it to the temporary copy it loads for the difference
    ''' check.
    ''' </summary>
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Change table keyed by column name with the new value; Update writes each key verbatim as a
    ''' column name, so keys must match the table's column names exactly.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True after construction, Clear and Delete, and after a Load that found no row; false after a
    ''' successful Load, Add or Update.
    ''' </summary>
    Private m_bIsNew As Boolean

#End Region

#Region "IDatabaseObject"
    ReadOnly Property UniqueIdentifier As Integer Implements fenvibex.DataTools.IDatabaseObject.UniqueIdentifier
        Get
            ' Returns the row key, which is 0 until Load finds a row or Add inserts one.
            Return ID
        End Get
    End Property
    Public Sub ReLoad() Implements fenvibex.DataTools.IDatabaseObject.ReLoad
        ' With ID 0 there is no row to reread, so nothing happens. The ID is copied first because
        ' Clear zeroes it.
        If (ID <> 0) Then
            Dim tmpID As Integer = ID
            Clear()
            Load(tmpID)
        End If
    End Sub
    Overloads Function GetHashCode() As Integer Implements fenvibex.DataTools.IDatabaseObject.GetHashCode
        ' Hashes the ToString text, so two instances with the same ID and the same field values
        ' give the same code; Update relies on this to detect changes made elsewhere.
        Return Me.ToString.GetHashCode
    End Function
#End Region

#Region "Events"
    ''' <summary>
    ''' Each event is raised only from its property setter when the value actually changes. Clear
    ''' assigns fields directly and raises none, so during Load a handler receives an event for
    ''' every column that is non-null and non-zero.
    ''' </summary>
    Public Event ReportIDChanged As EventHandler
    Public Event Accessibility_ModifiedPlanChanged As EventHandler
    Public Event Accessibility_ModifiedProgramChanged As EventHandler
    Public Event Accessibility_OtherChanged As EventHandler
    Public Event AT_TotalChanged As EventHandler
    Public Event Education_TotalChanged As EventHandler
    Public Event Employment_EmployersEducatedChanged As EventHandler
    Public Event Employment_EmployersProvidingChanged As EventHandler
    Public Event Employment_OtherChanged As EventHandler
    Public Event HealthCare_TotalChanged As EventHandler
    Public Event Housing_IncreasedChanged As EventHandler
    Public Event Housing_OtherChanged As EventHandler
    Public Event OngoingSupport_TotalChanged As EventHandler
    Public Event Transportation_ServiceExpandedGeoChanged As EventHandler
    Public Event Transportation_ServiceHoursExpandedChanged As EventHandler
    Public Event Transportation_ServiceIncreasedAccessChanged As EventHandler
    Public Event Transportation_OtherChanged As EventHandler
    Public Event Other_TotalChanged As EventHandler
    Public Event Relocation_TotalChanged As EventHandler
    Public Event Recreation_TotalChanged As EventHandler

#End Region


#Region "Properties"
    ''' <summary>
    ''' Read-only; set only by Load and Add.
    ''' </summary>
    ReadOnly Property ID As Integer
        Get
            Return m_iID
        End Get
    End Property

    ''' <summary>
    ''' Pattern shared by every counter property below: a new value is stored, recorded or
    ''' overwritten under its column name in the change table, then the matching event fires;
    ''' assigning the current value does nothing. Example: ReportID 0, set to 7, gives the entry
    ''' ReportID=7; setting 7 again changes nothing.
    ''' </summary>
    Property ReportID As Integer
        Get
            Return m_iReportID
        End Get
        Set(ByVal Value As Integer)
            If m_iReportID <> Value Then
                m_iReportID = Value
                ' Overwriting keeps one entry per column, so repeated edits send only the last
                ' value to Update.
                If (m_UpdateHash.ContainsKey("ReportID")) Then
                    m_UpdateHash("ReportID") = m_iReportID
                Else
                    m_UpdateHash.Add("ReportID", m_iReportID)
                End If
                RaiseEvent ReportIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting this back to its loaded value after a change still leaves the entry in place, so
    ''' HasChanges stays true until Update or Load runs.
    ''' </summary>
    Property Accessibility_ModifiedPlan As Integer
        Get
            Return m_iAccessibility_ModifiedPlan
        End Get
        Set(ByVal Value As Integer)
            If m_iAccessibility_ModifiedPlan <> Value Then
                m_iAccessibility_ModifiedPlan = Value
                If (m_UpdateHash.ContainsKey("Accessibility_ModifiedPlan")) Then
                    m_UpdateHash("Accessibility_ModifiedPlan") = m_iAccessibility_ModifiedPlan
                Else
                    m_UpdateHash.Add("Accessibility_ModifiedPlan", m_iAccessibility_ModifiedPlan)
                End If
                RaiseEvent Accessibility_ModifiedPlanChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setter depends on the constructor having created the change table; it is never replaced
    ''' afterwards, only emptied.
    ''' </summary>
    Property Accessibility_ModifiedProgram As Integer
        Get
            Return m_iAccessibility_ModifiedProgram
        End Get
        Set(ByVal Value As Integer)
            If m_iAccessibility_ModifiedProgram <> Value Then
                m_iAccessibility_ModifiedProgram = Value
                If (m_UpdateHash.ContainsKey("Accessibility_ModifiedProgram")) Then
                    m_UpdateHash("Accessibility_ModifiedProgram") = m_iAccessibility_ModifiedProgram
                Else
                    m_UpdateHash.Add("Accessibility_ModifiedProgram", m_iAccessibility_ModifiedProgram)
                End If
                RaiseEvent Accessibility_ModifiedProgramChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Accessibility_Other", which Update uses as the column name.
    ''' </summary>
    Property Accessibility_Other As Integer
        Get
            Return m_iAccessibility_Other
        End Get
        Set(ByVal Value As Integer)
            If m_iAccessibility_Other <> Value Then
                m_iAccessibility_Other = Value
                If (m_UpdateHash.ContainsKey("Accessibility_Other")) Then
                    m_UpdateHash("Accessibility_Other") = m_iAccessibility_Other
                Else
                    m_UpdateHash.Add("Accessibility_Other", m_iAccessibility_Other)
                End If
                RaiseEvent Accessibility_OtherChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' A value of 0 is written as Null by Add, though Update writes 0 as the number 0.
    ''' </summary>
    Property AT_Total As Integer
        Get
            Return m_iAT_Total
        End Get
        Set(ByVal Value As Integer)
            If m_iAT_Total <> Value Then
                m_iAT_Total = Value
                If (m_UpdateHash.ContainsKey("AT_Total")) Then
                    m_UpdateHash("AT_Total") = m_iAT_Total
                Else
                    m_UpdateHash.Add("AT_Total", m_iAT_Total)
                End If
                RaiseEvent AT_TotalChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changed values reach the database only through Update; Add inserts every field regardless of
    ''' the change table.
    ''' </summary>
    Property Education_Total As Integer
        Get
            Return m_iEducation_Total
        End Get
        Set(ByVal Value As Integer)
            If m_iEducation_Total <> Value Then
                m_iEducation_Total = Value
                If (m_UpdateHash.ContainsKey("Education_Total")) Then
                    m_UpdateHash("Education_Total") = m_iEducation_Total
                Else
                    m_UpdateHash.Add("Education_Total", m_iEducation_Total)
                End If
                RaiseEvent Education_TotalChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change-tracking rule: an event and an entry only when the value differs.
    ''' </summary>
    Property Employment_EmployersEducated As Integer
        Get
            Return m_iEmployment_EmployersEducated
        End Get
        Set(ByVal Value As Integer)
            If m_iEmployment_EmployersEducated <> Value Then
                m_iEmployment_EmployersEducated = Value
                If (m_UpdateHash.ContainsKey("Employment_EmployersEducated")) Then
                    m_UpdateHash("Employment_EmployersEducated") = m_iEmployment_EmployersEducated
                Else
                    m_UpdateHash.Add("Employment_EmployersEducated", m_iEmployment_EmployersEducated)
                End If
                RaiseEvent Employment_EmployersEducatedChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Employment_EmployersProviding".
    ''' </summary>
    Property Employment_EmployersProviding As Integer
        Get
            Return m_iEmployment_EmployersProviding
        End Get
        Set(ByVal Value As Integer)
            If m_iEmployment_EmployersProviding <> Value Then
                m_iEmployment_EmployersProviding = Value
                If (m_UpdateHash.ContainsKey("Employment_EmployersProviding")) Then
                    m_UpdateHash("Employment_EmployersProviding") = m_iEmployment_EmployersProviding
                Else
                    m_UpdateHash.Add("Employment_EmployersProviding", m_iEmployment_EmployersProviding)
                End If
                RaiseEvent Employment_EmployersProvidingChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Employment_Other".
    ''' </summary>
    Property Employment_Other As Integer
        Get
            Return m_iEmployment_Other
        End Get
        Set(ByVal Value As Integer)
            If m_iEmployment_Other <> Value Then
                m_iEmployment_Other = Value
                If (m_UpdateHash.ContainsKey("Employment_Other")) Then
                    m_UpdateHash("Employment_Other") = m_iEmployment_Other
                Else
                    m_UpdateHash.Add("Employment_Other", m_iEmployment_Other)
                End If
                RaiseEvent Employment_OtherChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "HealthCare_Total".
    ''' </summary>
    Property HealthCare_Total As Integer
        Get
            Return m_iHealthCare_Total
        End Get
        Set(ByVal Value As Integer)
            If m_iHealthCare_Total <> Value Then
                m_iHealthCare_Total = Value
                If (m_UpdateHash.ContainsKey("HealthCare_Total")) Then
                    m_UpdateHash("HealthCare_Total") = m_iHealthCare_Total
                Else
                    m_UpdateHash.Add("HealthCare_Total", m_iHealthCare_Total)
                End If
                RaiseEvent HealthCare_TotalChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Housing_Increased".
    ''' </summary>
    Property Housing_Increased As Integer
        Get
            Return m_iHousing_Increased
        End Get
        Set(ByVal Value As Integer)
            If m_iHousing_Increased <> Value Then
                m_iHousing_Increased = Value
                If (m_UpdateHash.ContainsKey("Housing_Increased")) Then
                    m_UpdateHash("Housing_Increased") = m_iHousing_Increased
                Else
                    m_UpdateHash.Add("Housing_Increased", m_iHousing_Increased)
                End If
                RaiseEvent Housing_IncreasedChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Housing_Other".
    ''' </summary>
    Property Housing_Other As Integer
        Get
            Return m_iHousing_Other
        End Get
        Set(ByVal Value As Integer)
            If m_iHousing_Other <> Value Then
                m_iHousing_Other = Value
                If (m_UpdateHash.ContainsKey("Housing_Other")) Then
                    m_UpdateHash("Housing_Other") = m_iHousing_Other
                Else
                    m_UpdateHash.Add("Housing_Other", m_iHousing_Other)
                End If
                RaiseEvent Housing_OtherChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "OngoingSupport_Total".
    ''' </summary>
    Property OngoingSupport_Total As Integer
        Get
            Return m_iOngoingSupport_Total
        End Get
        Set(ByVal Value As Integer)
            If m_iOngoingSupport_Total <> Value Then
                m_iOngoingSupport_Total = Value
                If (m_UpdateHash.ContainsKey("OngoingSupport_Total")) Then
                    m_UpdateHash("OngoingSupport_Total") = m_iOngoingSupport_Total
                Else
                    m_UpdateHash.Add("OngoingSupport_Total", m_iOngoingSupport_Total)
                End If
                RaiseEvent OngoingSupport_TotalChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Transportation_ServiceExpandedGeo".
    ''' </summary>
    Property Transportation_ServiceExpandedGeo As Integer
        Get
            Return m_iTransportation_ServiceExpandedGeo
        End Get
        Set(ByVal Value As Integer)
            If m_iTransportation_ServiceExpandedGeo <> Value Then
                m_iTransportation_ServiceExpandedGeo = Value
                If (m_UpdateHash.ContainsKey("Transportation_ServiceExpandedGeo")) Then
                    m_UpdateHash("Transportation_ServiceExpandedGeo") = m_iTransportation_ServiceExpandedGeo
                Else
                    m_UpdateHash.Add("Transportation_ServiceExpandedGeo", m_iTransportation_ServiceExpandedGeo)
                End If
                RaiseEvent Transportation_ServiceExpandedGeoChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Transportation_ServiceHoursExpanded".
    ''' </summary>
    Property Transportation_ServiceHoursExpanded As Integer
        Get
            Return m_iTransportation_ServiceHoursExpanded
        End Get
        Set(ByVal Value As Integer)
            If m_iTransportation_ServiceHoursExpanded <> Value Then
                m_iTransportation_ServiceHoursExpanded = Value
                If (m_UpdateHash.ContainsKey("Transportation_ServiceHoursExpanded")) Then
                    m_UpdateHash("Transportation_ServiceHoursExpanded") = m_iTransportation_ServiceHoursExpanded
                Else
                    m_UpdateHash.Add("Transportation_ServiceHoursExpanded", m_iTransportation_ServiceHoursExpanded)
                End If
                RaiseEvent Transportation_ServiceHoursExpandedChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Transportation_ServiceIncreasedAccess".
    ''' </summary>
    Property Transportation_ServiceIncreasedAccess As Integer
        Get
            Return m_iTransportation_ServiceIncreasedAccess
        End Get
        Set(ByVal Value As Integer)
            If m_iTransportation_ServiceIncreasedAccess <> Value Then
                m_iTransportation_ServiceIncreasedAccess = Value
                If (m_UpdateHash.ContainsKey("Transportation_ServiceIncreasedAccess")) Then
                    m_UpdateHash("Transportation_ServiceIncreasedAccess") = m_iTransportation_ServiceIncreasedAccess
                Else
                    m_UpdateHash.Add("Transportation_ServiceIncreasedAccess", m_iTransportation_ServiceIncreasedAccess)
                End If
                RaiseEvent Transportation_ServiceIncreasedAccessChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Transportation_Other".
    ''' </summary>
    Property Transportation_Other As Integer
        Get
            Return m_iTransportation_Other
        End Get
        Set(ByVal Value As Integer)
            If m_iTransportation_Other <> Value Then
                m_iTransportation_Other = Value
                If (m_UpdateHash.ContainsKey("Transportation_Other")) Then
                    m_UpdateHash("Transportation_Other") = m_iTransportation_Other
                Else
                    m_UpdateHash.Add("Transportation_Other", m_iTransportation_Other)
                End If
                RaiseEvent Transportation_OtherChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Recreation_Total".
    ''' </summary>
    Property Recreation_Total As Integer
        Get
            Return m_iRecreation_Total
        End Get
        Set(ByVal Value As Integer)
            If m_iRecreation_Total <> Value Then
                m_iRecreation_Total = Value
                If (m_UpdateHash.ContainsKey("Recreation_Total")) Then
                    m_UpdateHash("Recreation_Total") = m_iRecreation_Total
                Else
                    m_UpdateHash.Add("Recreation_Total", m_iRecreation_Total)
                End If
                RaiseEvent Recreation_TotalChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Relocation_Total".
    ''' </summary>
    Property Relocation_Total As Integer
        Get
            Return m_iRelocation_Total
        End Get
        Set(ByVal Value As Integer)
            If m_iRelocation_Total <> Value Then
                m_iRelocation_Total = Value
                If (m_UpdateHash.ContainsKey("Relocation_Total")) Then
                    m_UpdateHash("Relocation_Total") = m_iRelocation_Total
                Else
                    m_UpdateHash.Add("Relocation_Total", m_iRelocation_Total)
                End If
                RaiseEvent Relocation_TotalChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recorded under the key "Other_Total".
    ''' </summary>
    Property Other_Total As Integer
        Get
            Return m_iOther_Total
        End Get
        Set(ByVal Value As Integer)
            If m_iOther_Total <> Value Then
                m_iOther_Total = Value
                If (m_UpdateHash.ContainsKey("Other_Total")) Then
                    m_UpdateHash("Other_Total") = m_iOther_Total
                Else
                    m_UpdateHash.Add("Other_Total", m_iOther_Total)
                End If
                RaiseEvent Other_TotalChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
#End Region


#Region "Database Routines"
    ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' True while any setter change is still unwritten; Load, Add and Update empty the
            ' table, Clear empties it too, and Delete leaves it as it was.
            Return (m_UpdateHash.Count <> 0)
        End Get
    End Property

    ''' <summary>
    ''' The change table must exist before any setter runs, so it is created here and only cleared
    ''' later.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable()
        m_bIsNew = True
    End Sub

    Public Function Load(ByVal _ID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bReturnValue As Boolean = False
        Dim sSQL As String
        Dim dr As IDataReader = Nothing

        Try

            ' Starts from all zeros so columns that are null in the row stay 0 and nothing from an
            ' earlier record remains.
            Clear()

            ' The integer key is concatenated into the query text.
            sSQL = "SELECT * FROM [CommunityOutcomes] WHERE ID = " & _ID

            dr = m_oDataClient.ExecuteReader(sSQL)

            ' Only the first row is read. If none matches, the object stays cleared, IsNew stays
            ' true and the function returns False.
            If dr.Read Then
                ' The key is assigned to the field directly, so it adds nothing to the change
                ' table and raises no event.
                If Not IsDBNull(dr("ID")) Then m_iID = CInt(dr("ID"))
                ' Values go through the setters, so they fire change events and fill the change
                ' table, which is emptied again after the last column.
                If Not IsDBNull(dr("ReportID")) Then Me.ReportID = CInt(dr("ReportID"))
                If Not IsDBNull(dr("Accessibility_ModifiedPlan")) Then Me.Accessibility_ModifiedPlan = CInt(dr("Accessibility_ModifiedPlan"))
                If Not IsDBNull(dr("Accessibility_ModifiedProgram")) Then Me.Accessibility_ModifiedProgram = CInt(dr("Accessibility_ModifiedProgram"))
                If Not IsDBNull(dr("Accessibility_Other")) Then Me.Accessibility_Other = CInt(dr("Accessibility_Other"))
                If Not IsDBNull(dr("AT_Total")) Then Me.AT_Total = CInt(dr("AT_Total"))
                If Not IsDBNull(dr("Education_Total")) Then Me.Education_Total = CInt(dr("Education_Total"))
                If Not IsDBNull(dr("Employment_EmployersEducated")) Then Me.Employment_EmployersEducated = CInt(dr("Employment_EmployersEducated"))
                If Not IsDBNull(dr("Employment_EmployersProviding")) Then Me.Employment_EmployersProviding = CInt(dr("Employment_EmployersProviding"))
                If Not IsDBNull(dr("Employment_Other")) Then Me.Employment_Other = CInt(dr("Employment_Other"))
                If Not IsDBNull(dr("HealthCare_Total")) Then Me.HealthCare_Total = CInt(dr("HealthCare_Total"))
                If Not IsDBNull(dr("Housing_Increased")) Then Me.Housing_Increased = CInt(dr("Housing_Increased"))
                If Not IsDBNull(dr("Housing_Other")) Then Me.Housing_Other = CInt(dr("Housing_Other"))
                If Not IsDBNull(dr("OngoingSupport_Total")) Then Me.OngoingSupport_Total = CInt(dr("OngoingSupport_Total"))
                If Not IsDBNull(dr("Transportation_ServiceExpandedGeo")) Then Me.Transportation_ServiceExpandedGeo = CInt(dr("Transportation_ServiceExpandedGeo"))
                If Not IsDBNull(dr("Transportation_ServiceHoursExpanded")) Then Me.Transportation_ServiceHoursExpanded = CInt(dr("Transportation_ServiceHoursExpanded"))
                If Not IsDBNull(dr("Transportation_ServiceIncreasedAccess")) Then Me.Transportation_ServiceIncreasedAccess = CInt(dr("Transportation_ServiceIncreasedAccess"))
                If Not IsDBNull(dr("Transportation_Other")) Then Me.Transportation_Other = CInt(dr("Transportation_Other"))
                If Not IsDBNull(dr("Other_Total")) Then Me.Other_Total = CInt(dr("Other_Total"))
                If Not IsDBNull(dr("Recreation_Total")) Then Me.Recreation_Total = CInt(dr("Recreation_Total"))
                If Not IsDBNull(dr("Relocation_Total")) Then Me.Relocation_Total = CInt(dr("Relocation_Total"))


                ' Loaded values are not pending changes, so HasChanges is false afterwards.
                m_UpdateHash.Clear()
                ' Snapshot taken after every field is set so it matches what a later fresh Load of
                ' the same unchanged row produces.
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False
                bReturnValue = True
            End If


        Catch ex As Exception
            Throw ex
        Finally

            ' Runs on success and on error, so the reader is closed whether or not the query or a
            ' conversion fails.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
                dr = Nothing
            End If

        End Try

        ' True only when a row with that ID was found.
        Return bReturnValue
    End Function


    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        ' Fixed header followed by one "Name: value" line per field; for ID 12 and ReportID 7 the
        ' first data lines are "ID: 12" and "ReportID: 7". Changing this text or its order changes
        ' every hash, so snapshots from before the change would no longer match fresh loads.
        Dim sb As New StringBuilder("GARVADOR.Core::ccMICommunityOurcomes" & Environment.NewLine)
        sb.Append("ID: " & ID & Environment.NewLine)
        sb.Append("ReportID: " & ReportID & Environment.NewLine)
        sb.Append("Accessibility_ModifiedPlan: " & Accessibility_ModifiedPlan & Environment.NewLine)
        sb.Append("Accessibility_ModifiedProgram: " & Accessibility_ModifiedProgram & Environment.NewLine)
        sb.Append("Accessibility_Other: " & Accessibility_Other & Environment.NewLine)
        sb.Append("AT_Total: " & AT_Total & Environment.NewLine)
        sb.Append("Education_Total: " & Education_Total & Environment.NewLine)
        sb.Append("Employment_EmployersEducated: " & Employment_EmployersEducated & Environment.NewLine)
        sb.Append("Employment_EmployersProviding: " & Employment_EmployersProviding & Environment.NewLine)
        sb.Append("Employment_Other: " & Employment_Other & Environment.NewLine)
        sb.Append("HealthCare_Total: " & HealthCare_Total & Environment.NewLine)
        sb.Append("Housing_Increased: " & Housing_Increased & Environment.NewLine)
        sb.Append("Housing_Other: " & Housing_Other & Environment.NewLine)
        sb.Append("OngoingSupport_Total: " & OngoingSupport_Total & Environment.NewLine)
        sb.Append("Transportation_ServiceExpandedGeo: " & Transportation_ServiceExpandedGeo & Environment.NewLine)
        sb.Append("Transportation_ServiceHoursExpanded: " & Transportation_ServiceHoursExpanded & Environment.NewLine)
        sb.Append("Transportation_ServiceIncreasedAccess: " & Transportation_ServiceIncreasedAccess & Environment.NewLine)
        sb.Append("Transportation_Other: " & Transportation_Other & Environment.NewLine)
        sb.Append("Other_Total: " & Other_Total & Environment.NewLine)
        sb.Append("Recreation_Total: " & Recreation_Total & Environment.NewLine)
        sb.Append("Relocation_Total: " & Relocation_Total & Environment.NewLine)

        Return sb.ToString
    End Function

    Public Sub Clear() Implements IDatabaseObject.Clear

        ' Empties pending changes, so a cleared object reports no changes.
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If

        ' Fields are zeroed directly rather than through setters, so no events fire and no change
        ' entries are created.
        m_OriginalHashCode = 0
        m_iID = 0
        m_iReportID = 0
        m_iAccessibility_ModifiedPlan = 0
        m_iAccessibility_ModifiedProgram = 0
        m_iAccessibility_Other = 0
        m_iAT_Total = 0
        m_iEducation_Total = 0
        m_iEmployment_EmployersEducated = 0
        m_iEmployment_EmployersProviding = 0
        m_iEmployment_Other = 0
        m_iHealthCare_Total = 0
        m_iHousing_Increased = 0
        m_iHousing_Other = 0
        m_iOngoingSupport_Total = 0
        m_iTransportation_ServiceExpandedGeo = 0
        m_iTransportation_ServiceHoursExpanded = 0
        m_iTransportation_ServiceIncreasedAccess = 0
        m_iTransportation_Other = 0
        m_iOther_Total = 0
        m_iRecreation_Total = 0
        m_iRelocation_Total = 0
        ' A cleared object counts as new until Load finds a row or Add inserts one.
        m_bIsNew = True
    End Sub

    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

        Dim bReturnValue As Boolean = False

        ' With nothing pending the database is not touched and the function returns False.
        If Me.HasChanges Then

            If CheckForDifferences Then
                'First, check for differences
                Dim OriginalRecord As New cMICommunityOutcomes(m_oDataClient)
                ' A separate instance rereads the stored row, so this object's own pending values
                ' are kept. Its hash covers the stored row as it is now.
                OriginalRecord.Load(Me.ID)
                ' Example: loaded with AT_Total 3, another session stores 4; the reread text
                ' differs, its hash no longer equals the snapshot, and the exception stops the
                ' write. Passing False skips this reread.
                If OriginalRecord.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException()
                End If
            End If

            Try

                ' Hashtable enumeration order is not fixed, so the SET pairs can appear in any
                ' order; that does not affect the statement.
                Dim en As IDictionaryEnumerator
                en = m_UpdateHash.GetEnumerator

                Dim sSQL As String = "UPDATE [CommunityOutcomes] SET "

                While en.MoveNext
                    ' Every property in this class is an Integer, so each entry here produces
                    ' "Column = value, ".
                    If IsNumeric(en.Value) Then
                        sSQL &= en.Key & " = " & en.Value & ", "
                    ElseIf IsDate(en.Value) Then
                        ' A date equal to the default Date value is written as null rather than as
                        ' a date.
                        If en.Value = Nothing OrElse en.Value = #12:00:00 AM# Then
                            sSQL &= en.Key & " = null, "
                        Else
                            sSQL &= en.Key & " = " & m_oDataClient.FormatDate(en.Value) & ", "
                        End If
                    ElseIf (en.Key = "Notes" AndAlso en.Value = "") OrElse en.Value = String.Empty Then
                        sSQL &= en.Key & " = null, "
                    Else
                        ' Any other value is passed through the client's Quote before being added.
                        sSQL &= en.Key & " = " & CDataClientBase.Quote(en.Value) & ", "
                    End If
                End While

                ' Drops the trailing ", " left by the last pair. Example: entries ReportID=7 and
                ' AT_Total=3 give "UPDATE [CommunityOutcomes] SET ReportID = 7, AT_Total = 3 WHERE
                ' ID=12".
                sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                ' Targets the row by the stored key; with ID 0 the WHERE clause is ID=0, so a new
                ' object needs Add before Update.
                sSQL &= " WHERE ID=" & m_iID

                m_oDataClient.ExecuteNonQuery(sSQL)

                ' After a successful write the object matches the database, so pending changes are
                ' dropped and a new snapshot is taken for the next check.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False
                bReturnValue = True

            Catch ex As Exception
                Throw ex
            End Try
        End If
        ' True only when an UPDATE statement was executed.
        Return bReturnValue

    End Function

    Public Function Delete() As Boolean Implements IDatabaseObject.Delete

        Dim bReturnValue As Boolean = False
        Try

            ' Removes the row by key. ID, field values, change table and snapshot are left as they
            ' were; only IsNew is set.
            Dim sSQL As String = "DELETE FROM [CommunityOutcomes] WHERE ID = " & m_iID
            m_oDataClient.ExecuteNonQuery(sSQL)
            ' Marking the object new lets Add insert its current values again as a fresh row.
            m_bIsNew = True
            bReturnValue = True

        Catch ex As Exception
            Throw ex
        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Inserts every field, not just the changed ones; the column list and the value list must stay
    ''' in the same order.
    ''' </summary>
    Public Function Add() As Boolean Implements IDatabaseObject.Add

        Dim bReturnValue As Boolean = False
        Try

            ' Each column name is followed by a separator; the empty string closes the expression
            ' so the trailing separator can be stripped next.
            Dim sSQL As String = "INSERT INTO [CommunityOutcomes] (" & _
                "ReportID, " & _
                "Accessibility_ModifiedPlan, " & _
                "Accessibility_ModifiedProgram, " & _
                "Accessibility_Other, " & _
                "AT_Total, " & _
                "Education_Total, " & _
                "Employment_EmployersEducated, " & _
                "Employment_EmployersProviding, " & _
                "Employment_Other, " & _
                "HealthCare_Total, " & _
                "Housing_Increased, " & _
                "Housing_Other, " & _
                "OngoingSupport_Total, " & _
                "Transportation_ServiceExpandedGeo, " & _
                "Transportation_ServiceHoursExpanded, " & _
                "Transportation_ServiceIncreasedAccess, " & _
                "Transportation_Other, " & _
                "Other_Total," & _
                "Recreation_Total," & _
                "Relocation_Total, " & _
                ""

            ' Removes the last ", " after Relocation_Total before the column list is closed.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            ' An Integer compared with Nothing is compared with 0, so each zero field becomes the
            ' text Null and any other value its number. Example: AT_Total 0 gives Null; AT_Total 5
            ' gives 5.
            sSQL &= ") VALUES (" & _
                IIf(m_iReportID <> Nothing, m_iReportID, "Null") & ", " & _
                IIf(m_iAccessibility_ModifiedPlan <> Nothing, m_iAccessibility_ModifiedPlan, "Null") & ", " & _
                IIf(m_iAccessibility_ModifiedProgram <> Nothing, m_iAccessibility_ModifiedProgram, "Null") & ", " & _
                IIf(m_iAccessibility_Other <> Nothing, m_iAccessibility_Other, "Null") & ", " & _
                IIf(m_iAT_Total <> Nothing, m_iAT_Total, "Null") & ", " & _
                IIf(m_iEducation_Total <> Nothing, m_iEducation_Total, "Null") & ", " & _
                IIf(m_iEmployment_EmployersEducated <> Nothing, m_iEmployment_EmployersEducated, "Null") & ", " & _
                IIf(m_iEmployment_EmployersProviding <> Nothing, m_iEmployment_EmployersProviding, "Null") & ", " & _
                IIf(m_iEmployment_Other <> Nothing, m_iEmployment_Other, "Null") & ", " & _
                IIf(m_iHealthCare_Total <> Nothing, m_iHealthCare_Total, "Null") & ", " & _
                IIf(m_iHousing_Increased <> Nothing, m_iHousing_Increased, "Null") & ", " & _
                IIf(m_iHousing_Other <> Nothing, m_iHousing_Other, "Null") & ", " & _
                IIf(m_iOngoingSupport_Total <> Nothing, m_iOngoingSupport_Total, "Null") & ", " & _
                IIf(m_iTransportation_ServiceExpandedGeo <> Nothing, m_iTransportation_ServiceExpandedGeo, "Null") & ", " & _
                IIf(m_iTransportation_ServiceHoursExpanded <> Nothing, m_iTransportation_ServiceHoursExpanded, "Null") & ", " & _
                IIf(m_iTransportation_ServiceIncreasedAccess <> Nothing, m_iTransportation_ServiceIncreasedAccess, "Null") & ", " & _
                IIf(m_iTransportation_Other <> Nothing, m_iTransportation_Other, "Null") & ", " & _
                IIf(m_iOther_Total <> Nothing, m_iOther_Total, "Null") & ", " & _
                IIf(m_iRecreation_Total <> Nothing, m_iRecreation_Total, "Null") & ", " & _
                IIf(m_iRelocation_Total <> Nothing, m_iRelocation_Total, "Null") & ", " & _
                ""

            ' Removes the trailing ", " after the last value before the closing parenthesis is
            ' added.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ")"

            ' The new row's ID is read back with the insert, so another session's new row is
            ' never taken for it.
            m_iID = CInt(m_oDataClient.ExecuteInsert(sSQL))
            ' The object now stands for the inserted row: it is no longer new, nothing is pending,
            ' and the snapshot covers the new ID.
            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString.GetHashCode
            bReturnValue = True


        Catch ex As Exception
            Throw ex
        End Try

        ' True only when the insert ran and returned a key.
        Return bReturnValue
    End Function


#End Region


End Class
