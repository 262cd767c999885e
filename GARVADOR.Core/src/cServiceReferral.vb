' Holds one row of the People-Services-Referrals Junction table in private fields and moves it to
' and from the database: Load reads it by HID, Add inserts it and keeps the new HID, Update writes
' only the changed columns, and Delete removes it together with its People-Referrals-Orgs Junction
' rows. Each property setter records the new value in m_UpdateHash under the column name and
' raises its Changed event. Update turns that hash into one UPDATE statement and then calls
' UpdateAdapters. UpdateAdapters saves the staff and organisation lists, which are loaded the
' first time they are read and filtered by the HID held at that moment. The replica flag given to
' the constructor adds rNew and rChange values to the SQL that is written.
Imports fenvibex.DataTools

''' <summary>
''' Represent a single referral/service junction object.
''' </summary>
''' <remarks>
''' This class is <b>not</b> backwards compatible.  It contains new data elements.  Older
''' replicas will return "default" values for these elements.
''' </remarks>
Public Class cServiceReferral
    ''' <summary>
    ''' Each Changed event is raised by its setter only when the value really changes. Load, Clear
    ''' and the constructors write the fields directly and raise no events. The RequestDate setter
    ''' raises three events, because RequestDateOnly and RequestTimeOnly are views of the same
    ''' field.
    ''' </summary>
    Public Event PersonIDChanged As EventHandler
    Public Event ServiceIDChanged As EventHandler
    Public Event ReferralIDChanged As EventHandler
    Public Event ReferralNameChanged As EventHandler
    Public Event RequestDateChanged As EventHandler
    Public Event RequestDateOnlyChanged As EventHandler
    Public Event RequestTimeOnlyChanged As EventHandler
    Public Event EndDateChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event OrganizationIDChanged As EventHandler
    Public Event IncentiveIDChanged As EventHandler
    Public Event ReasonIDChanged As EventHandler
    Public Event ProvisionIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event FromOrganizationIDChanged As EventHandler
    Public Event ReferralSourceIDChanged As EventHandler
    Public Event ReceiveInfoChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
    Public Event HoursChanged As EventHandler
    Public Event AccessCodeChanged As EventHandler

    ''' <summary>
    ''' Stays Nothing until ReferredToStaff is first read. While it is Nothing, HasChanges and
    ''' UpdateAdapters ignore staff rows entirely.
    ''' </summary>
    Private m_dsReferredToStaff As DataSet
    ''' <summary>
    ''' Built together with m_dsReferredToStaff. It carries the insert, update and delete commands
    ''' that UpdateAdapters runs.
    ''' </summary>
    Private m_daReferredToStaff As IDbDataAdapter

    ''' <summary>
    ''' Stays Nothing until ReferredToOrgs is first read. It is handled the same way as the staff
    ''' set, but keyed on OrganizationID.
    ''' </summary>
    Private m_dsReferredToOrgs As DataSet
    Private m_daReferredToOrgs As IDbDataAdapter

    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps a column name to its pending value. Update concatenates each key straight into the SET
    ''' clause, so every key must be a real column name of People-Services-Referrals Junction.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' Set to True by the constructor, Clear and Delete. Set to False after a successful Load, Add
    ''' or Update.
    ''' </summary>
    Private m_bIsNew As Boolean

    ''' <summary>
    ''' Works on a copy, so the caller's row states are not changed. Rows whose column is null are
    ''' removed from the copy before the check. For example, with one unchanged row and one added
    ''' row whose PersonID is null, the copy keeps only the unchanged row and the result is False.
    ''' Rows marked Deleted are not matched by the null filter, so pending deletions still count as
    ''' changes.
    ''' </summary>
    Private Function DataSetHasChanges(ByRef dsToTest As DataSet, ByVal tableIndex As Integer, ByVal columnToCheck As String) As Boolean
        Dim dsTest As DataSet = dsToTest.Copy()
        Dim drNulls() As DataRow = dsTest.Tables(tableIndex).Select("[" & columnToCheck & "] is Null")
        For Each dr As DataRow In drNulls
            dsTest.Tables(tableIndex).Rows.Remove(dr)
        Next
        Return dsTest.HasChanges()
    End Function

    Private m_iPersonID As Integer = 0
    Public Property PersonID() As Integer
        Get
            Return m_iPersonID
        End Get
        Set(ByVal value As Integer)
            ' Every writable property uses this same pattern: compare, store, put the value into
            ' the hash, then raise the event. The hash holds only the latest value, so repeated
            ' sets produce one SET entry. The comparison is against the current value, not the
            ' loaded one: load PersonID 5, set 7, then set 5, and the hash still holds PersonID=5,
            ' so HasChanges stays True.
            If m_iPersonID <> value Then
                m_iPersonID = value

                If Me.m_UpdateHash.ContainsKey("PersonID") Then
                    Me.m_UpdateHash.Item("PersonID") = Me.m_iPersonID
                Else
                    Me.m_UpdateHash.Add("PersonID", Me.m_iPersonID)
                End If
                RaiseEvent PersonIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iServiceID As Integer = 0
    Public Property ServiceID() As Integer
        Get
            Return m_iServiceID
        End Get
        Set(ByVal value As Integer)
            If m_iServiceID <> value Then
                m_iServiceID = value

                If Me.m_UpdateHash.ContainsKey("ServiceID") Then
                    Me.m_UpdateHash.Item("ServiceID") = Me.m_iServiceID
                Else
                    Me.m_UpdateHash.Add("ServiceID", Me.m_iServiceID)
                End If
                RaiseEvent ServiceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Looked up on every read through cService.GetName, using the current ServiceID. The result is
    ''' not cached, so each access goes to the data client.
    ''' </summary>
    Public ReadOnly Property Service() As String
        Get
            Return cService.GetName(m_oDataClient, Me.m_iServiceID)
        End Get
    End Property
    Private m_iAccessCode As Integer = 0
    Public Property AccessCode() As Integer
        Get
            Return m_iAccessCode
        End Get
        Set(ByVal value As Integer)
            If m_iAccessCode <> value Then
                m_iAccessCode = value

                If Me.m_UpdateHash.ContainsKey("AccessCode") Then
                    Me.m_UpdateHash.Item("AccessCode") = Me.m_iAccessCode
                Else
                    Me.m_UpdateHash.Add("AccessCode", Me.m_iAccessCode)
                End If
                RaiseEvent AccessCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iReferralID As Integer = 0
    Public Property ReferralID() As Integer
        Get
            Return m_iReferralID
        End Get
        Set(ByVal value As Integer)
            If m_iReferralID <> value Then
                m_iReferralID = value

                If Me.m_UpdateHash.ContainsKey("ReferralID") Then
                    Me.m_UpdateHash.Item("ReferralID") = Me.m_iReferralID
                Else
                    Me.m_UpdateHash.Add("ReferralID", Me.m_iReferralID)
                End If
                RaiseEvent ReferralIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Passes ReferralID, not PersonID, to cDatabaseUser.GetName, together with the lastNameFirst
    ''' flag. It is looked up on every read.
    ''' </summary>
    Public ReadOnly Property ReferredToName(Optional ByVal lastNameFirst As Boolean = False) As String
        Get
            Return cDatabaseUser.GetName(m_oDataClient, Me.ReferralID, lastNameFirst)
        End Get
    End Property
    Private m_sReferralName As String = Nothing
    Public Property ReferralName() As String
        Get
            Return m_sReferralName
        End Get
        Set(ByVal value As String)
            ' The VB string <> operator treats Nothing and "" as equal. Setting "" while the field
            ' is Nothing therefore does nothing: no hash entry and no event.
            If m_sReferralName <> value Then
                m_sReferralName = value

                If Me.m_UpdateHash.ContainsKey("ReferralName") Then
                    Me.m_UpdateHash.Item("ReferralName") = Me.m_sReferralName
                Else
                    Me.m_UpdateHash.Add("ReferralName", Me.m_sReferralName)
                End If
                RaiseEvent ReferralNameChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' DateTime.MinValue marks "not set". Add writes Null for it, and Update writes null when the
    ''' pending value equals MinValue.
    ''' </summary>
    Private m_dRequestDate As DateTime = DateTime.MinValue
    Public Property RequestDate() As System.DateTime
        Get
            Return m_dRequestDate
        End Get
        Set(ByVal value As System.DateTime)
            If m_dRequestDate <> value Then
                m_dRequestDate = value

                If Me.m_UpdateHash.ContainsKey("RequestDate") Then
                    Me.m_UpdateHash.Item("RequestDate") = Me.m_dRequestDate
                Else
                    Me.m_UpdateHash.Add("RequestDate", Me.m_dRequestDate)
                End If
                RaiseEvent RequestDateChanged(Me, New EventArgs)
                RaiseEvent RequestDateOnlyChanged(Me, New EventArgs)
                RaiseEvent RequestTimeOnlyChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gives the date part of RequestDate. The setter replaces only the year, month and day.
    ''' </summary>
    Public Property RequestDateOnly() As System.DateTime
        Get
            ' Round-trips through the current culture's short date string, so the result has a
            ' time of 00:00:00. For example, a stored time of 14:30:15 comes back as midnight on
            ' the same day.
            Return CType(Me.RequestDate.ToShortDateString, DateTime)
        End Get
        Set(ByVal value As System.DateTime)
            ' Keeps the current hour, minute and second and drops milliseconds. When the value
            ' differs, the RequestDate setter already raises RequestDateOnlyChanged, so this line
            ' raises it a second time. When nothing changes, this is the only time it is raised.
            Me.RequestDate = New DateTime(value.Year, value.Month, value.Day, RequestDate.Hour, RequestDate.Minute, RequestDate.Second)
            RaiseEvent RequestDateOnlyChanged(Me, New EventArgs)
        End Set
    End Property
    Public Property RequestTimeOnly() As System.DateTime
        Get
            ' Rebuilds the value from the short date and short time strings and parses it back.
            ' Whatever the culture's short time pattern leaves out, usually the seconds, is lost.
            ' For example, 14:30:15 reads back as 14:30:00.
            Return CType(Me.RequestDate.ToShortDateString & " " & Me.RequestDate.ToShortTimeString, DateTime)
        End Get
        Set(ByVal value As System.DateTime)
            ' Keeps the current year, month and day and takes the hour, minute and second from
            ' value. As with RequestDateOnly, the event can be raised here even if RequestDate
            ' itself did not change.
            Me.RequestDate = New DateTime(RequestDate.Year, RequestDate.Month, RequestDate.Day, value.Hour, value.Minute, value.Second)
            RaiseEvent RequestTimeOnlyChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' MinValue also means "not set" here, and Add and Update treat it the same way as RequestDate.
    ''' </summary>
    Private m_dEndDate As DateTime = DateTime.MinValue
    Public Property EndDate() As System.DateTime
        Get
            Return m_dEndDate
        End Get
        Set(ByVal value As System.DateTime)
            If m_dEndDate <> value Then
                m_dEndDate = value

                If Me.m_UpdateHash.ContainsKey("EndDate") Then
                    Me.m_UpdateHash.Item("EndDate") = Me.m_dEndDate
                Else
                    Me.m_UpdateHash.Add("EndDate", Me.m_dEndDate)
                End If
                RaiseEvent EndDateChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starts as "", but Clear sets it to Nothing. Both compare equal under VB string rules, and
    ''' Add writes both as Null.
    ''' </summary>
    Private m_sNotes As String = ""
    Public Property Notes() As String
        Get
            Return m_sNotes
        End Get
        Set(ByVal value As String)
            If m_sNotes <> value Then
                m_sNotes = value

                If Me.m_UpdateHash.ContainsKey("Notes") Then
                    Me.m_UpdateHash.Item("Notes") = Me.m_sNotes
                Else
                    Me.m_UpdateHash.Add("Notes", Me.m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The three-argument constructor sets this field directly, so that value is written by Add but
    ''' never placed in the hash for Update.
    ''' </summary>
    Private m_iUserID As Integer = 0
    Public Property UserID() As Integer
        Get
            Return m_iUserID
        End Get
        Set(ByVal value As Integer)
            If m_iUserID <> value Then
                m_iUserID = value

                If Me.m_UpdateHash.ContainsKey("UserID") Then
                    Me.m_UpdateHash.Item("UserID") = Me.m_iUserID
                Else
                    Me.m_UpdateHash.Add("UserID", Me.m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iIncentiveID As Integer = 0
    Public Property IncentiveID() As Integer
        Get
            Return m_iIncentiveID
        End Get
        Set(ByVal value As Integer)
            If m_iIncentiveID <> value Then
                m_iIncentiveID = value

                If Me.m_UpdateHash.ContainsKey("IncentiveID") Then
                    Me.m_UpdateHash.Item("IncentiveID") = Me.m_iIncentiveID
                Else
                    Me.m_UpdateHash.Add("IncentiveID", Me.m_iIncentiveID)
                End If
                RaiseEvent IncentiveIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iOrganizationID As Integer = 0
    Public Property OrganizationID() As Integer
        Get
            Return m_iOrganizationID
        End Get
        Set(ByVal value As Integer)
            If m_iOrganizationID <> value Then
                m_iOrganizationID = value

                If Me.m_UpdateHash.ContainsKey("OrganizationID") Then
                    Me.m_UpdateHash.Item("OrganizationID") = Me.m_iOrganizationID
                Else
                    Me.m_UpdateHash.Add("OrganizationID", Me.m_iOrganizationID)
                End If
                RaiseEvent OrganizationIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iReasonID As Integer = 0
    Public Property ReasonID() As Integer
        Get
            Return m_iReasonID
        End Get
        Set(ByVal value As Integer)
            If m_iReasonID <> value Then
                m_iReasonID = value

                If Me.m_UpdateHash.ContainsKey("ReasonID") Then
                    Me.m_UpdateHash.Item("ReasonID") = Me.m_iReasonID
                Else
                    Me.m_UpdateHash.Add("ReasonID", Me.m_iReasonID)
                End If
                RaiseEvent ReasonIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iProvisionID As Integer = 0
    Public Property ProvisionID() As Integer
        Get
            Return m_iProvisionID
        End Get
        Set(ByVal value As Integer)
            If m_iProvisionID <> value Then
                m_iProvisionID = value

                If Me.m_UpdateHash.ContainsKey("ProvisionID") Then
                    Me.m_UpdateHash.Item("ProvisionID") = Me.m_iProvisionID
                Else
                    Me.m_UpdateHash.Add("ProvisionID", Me.m_iProvisionID)
                End If
                RaiseEvent ProvisionIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iSiteID As Integer = 0
    Public Property SiteID() As Integer
        Get
            Return m_iSiteID
        End Get
        Set(ByVal value As Integer)
            If m_iSiteID <> value Then
                m_iSiteID = value

                If Me.m_UpdateHash.ContainsKey("SiteID") Then
                    Me.m_UpdateHash.Item("SiteID") = Me.m_iSiteID
                Else
                    Me.m_UpdateHash.Add("SiteID", Me.m_iSiteID)
                End If
                RaiseEvent SiteIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iFromOrganizationID As Integer = 0
    Public Property FromOrganizationID() As Integer
        Get
            Return m_iFromOrganizationID
        End Get
        Set(ByVal value As Integer)
            If m_iFromOrganizationID <> value Then
                m_iFromOrganizationID = value

                If Me.m_UpdateHash.ContainsKey("FromOrganizationID") Then
                    Me.m_UpdateHash.Item("FromOrganizationID") = Me.m_iFromOrganizationID
                Else
                    Me.m_UpdateHash.Add("FromOrganizationID", Me.m_iFromOrganizationID)
                End If
                RaiseEvent FromOrganizationIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Looked up on every read through cOrganization.GetName, using the current FromOrganizationID.
    ''' </summary>
    Public ReadOnly Property FromOrganization() As String
        Get
            Return cOrganization.GetName(m_oDataClient, Me.m_iFromOrganizationID)
        End Get
    End Property
    Private m_iReferralSourceID As Integer = 0
    Public Property ReferralSourceID() As Integer
        Get
            Return m_iReferralSourceID
        End Get
        Set(ByVal value As Integer)
            If m_iReferralSourceID <> value Then
                m_iReferralSourceID = value

                If Me.m_UpdateHash.ContainsKey("ReferralSourceID") Then
                    Me.m_UpdateHash.Item("ReferralSourceID") = Me.m_iReferralSourceID
                Else
                    Me.m_UpdateHash.Add("ReferralSourceID", Me.m_iReferralSourceID)
                End If
                RaiseEvent ReferralSourceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public ReadOnly Property ReferralSource() As String
        Get
            Dim retVal As String = String.Empty

            ' Queries the database on every read. The "#0" format writes an ID of 0 as "0" rather
            ' than as an empty string. A DBNull result gives an empty string, and a Nothing result
            ' does too, because Convert.ToString(Nothing) is empty.
            Dim obj As Object = m_oDataClient.ExecuteScalar(String.Format("SELECT ReferralSource FROM [Referral Source Codes] where ReferralID = {0:#0}", ReferralSourceID))
            If Not IsDBNull(obj) Then
                retVal = Convert.ToString(obj)
            End If

            Return retVal
        End Get
    End Property
    ''' <summary>
    ''' Stored as an Integer behind a Boolean property. Assigning True stores -1 (CInt(True)), and
    ''' the getter turns any nonzero value back into True. The hash therefore holds -1 or 0, which
    ''' Update writes through its numeric branch.
    ''' </summary>
    Private m_bReceiveInfo As Integer = 0
    Public Property ReceiveInfo() As Boolean
        Get
            Return m_bReceiveInfo
        End Get
        Set(ByVal value As Boolean)
            If m_bReceiveInfo <> value Then
                m_bReceiveInfo = value

                If Me.m_UpdateHash.ContainsKey("ReceiveInfo") Then
                    Me.m_UpdateHash.Item("ReceiveInfo") = Me.m_bReceiveInfo
                Else
                    Me.m_UpdateHash.Add("ReceiveInfo", Me.m_bReceiveInfo)
                End If
                RaiseEvent ReceiveInfoChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Private m_iGrantID As Integer = 0
    Public Property GrantID() As Integer
        Get
            Return m_iGrantID
        End Get
        Set(ByVal value As Integer)
            If m_iGrantID <> value Then
                m_iGrantID = value

                If Me.m_UpdateHash.ContainsKey("GrantID") Then
                    Me.m_UpdateHash.Item("GrantID") = Me.m_iGrantID
                Else
                    Me.m_UpdateHash.Add("GrantID", Me.m_iGrantID)
                End If
                RaiseEvent GrantIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only Load, Add and Clear change this field. The junction queries and the WHERE clauses of
    ''' Update and Delete all depend on it.
    ''' </summary>
    Private m_iHID As Integer = 0
    Public ReadOnly Property HID() As Integer
        Get
            Return m_iHID
        End Get
    End Property
    ''' <summary>
    ''' Same Integer-behind-Boolean storage as m_bReceiveInfo: True is held as -1. Add sets it in
    ''' replica mode.
    ''' </summary>
    Private m_brNew As Integer = 0
    Public Property rNew() As Boolean
        Get
            Return m_brNew
        End Get
        Set(ByVal value As Boolean)
            If m_brNew <> value Then
                m_brNew = value

                If Me.m_UpdateHash.ContainsKey("rNew") Then
                    Me.m_UpdateHash.Item("rNew") = Me.m_brNew
                Else
                    Me.m_UpdateHash.Add("rNew", Me.m_brNew)
                End If
                RaiseEvent rNewChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same storage as m_brNew. Update sets it through the property in replica mode when the row is
    ''' not flagged as new.
    ''' </summary>
    Private m_brChange As Integer = 0
    Public Property rChange() As Boolean
        Get
            Return m_brChange
        End Get
        Set(ByVal value As Boolean)
            If m_brChange <> value Then
                m_brChange = value

                If Me.m_UpdateHash.ContainsKey("rChange") Then
                    Me.m_UpdateHash.Item("rChange") = Me.m_brChange
                Else
                    Me.m_UpdateHash.Add("rChange", Me.m_brChange)
                End If
                RaiseEvent rChangeChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Written with the invariant culture in Add and Update, so 1.5 is always sent as "1.5". Add
    ''' writes a value of 0 as Null.
    ''' </summary>
    Private m_dHours As Decimal = 0
    Public Property Hours() As Decimal
        Get
            Return m_dHours
        End Get
        Set(ByVal value As Decimal)
            If m_dHours <> value Then
                m_dHours = value

                If Me.m_UpdateHash.ContainsKey("Hours") Then
                    Me.m_UpdateHash.Item("Hours") = Me.m_dHours
                Else
                    Me.m_UpdateHash.Add("Hours", Me.m_dHours)
                End If
                RaiseEvent HoursChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Built once, on the first read, from the HID held at that moment. If it is read before Load
    ''' or Add, it is filtered on HID 0 and stays that way, because the cached set is never rebuilt.
    ''' MissingSchemaAction.Add lets Fill create the columns from the query result.
    ''' </summary>
    Public ReadOnly Property ReferredToStaff() As DataTable
        Get
            If (m_dsReferredToStaff Is Nothing) Then
                m_dsReferredToStaff = New DataSet
                Dim sql As String = "SELECT * FROM [People-Referrals-Orgs Junction] WHERE HID = " & m_iHID & " AND NOT isnull(PersonID) AND PersonID <> 0"

                m_daReferredToStaff = m_oDataClient.DataAdapter(sql)
                m_daReferredToStaff.MissingSchemaAction = MissingSchemaAction.Add

                m_daReferredToStaff.Fill(m_dsReferredToStaff)
                ' Makes PKID auto-increment locally, so rows the caller adds get a key without
                ' supplying one. The insert command never sends PKID, and UpdateAdapters refills
                ' the table afterwards.
                m_dsReferredToStaff.Tables(0).Columns("PKID").AutoIncrement = True
                m_dsReferredToStaff.Tables(0).Columns("PKID").AutoIncrementStep = 1
                m_dsReferredToStaff.Tables(0).Columns("PKID").AutoIncrementSeed = 1

                ' The RequestDate text comes from DateTime.Now when this list is first built, not
                ' when the row is saved. Every staff row inserted through this adapter gets that
                ' same timestamp. In replica mode the Boolean True is concatenated into the SQL
                ' text as its string form.
                Dim oCommand As IDbCommand = m_oDataClient.NewCommand(m_daReferredToStaff.SelectCommand.Connection)
                If Me.m_bIsReplica Then
                    oCommand.CommandText = "INSERT INTO [People-Referrals-Orgs Junction] (HID, PersonID, RequestDate, rNew) VALUES (@HID, @PersonID, " & m_oDataClient.FormatDate(DateTime.Now, False) & ", " & True & ")"

                Else
                    oCommand.CommandText = "INSERT INTO [People-Referrals-Orgs Junction] (HID, PersonID, RequestDate) VALUES (@HID, @PersonID, " & m_oDataClient.FormatDate(DateTime.Now, False) & ")"

                End If
                oCommand.CommandType = CommandType.Text
                ' The source column names bind each parameter to the matching column of the row
                ' being saved, and both are typed as UInt32. The order matters: the RowUpdating
                ' handlers read PersonID at index 1.
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@HID", DbType.UInt32, 0, "HID"))
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@PersonID", DbType.UInt32, 0, "PersonID"))
                m_daReferredToStaff.InsertCommand = oCommand

                oCommand = m_oDataClient.NewCommand(m_daReferredToStaff.SelectCommand.Connection)
                If Me.m_bIsReplica Then
                    ' The replica variant also sets rChange on every staff row it updates. Both
                    ' variants match the row by PKID.
                    oCommand.CommandText = "UPDATE [People-Referrals-Orgs Junction] SET HID = @HID, PersonID = @PersonID, rChange = " & True & " WHERE PKID = @PKID"
                Else
                    oCommand.CommandText = "UPDATE [People-Referrals-Orgs Junction] SET HID = @HID, PersonID = @PersonID WHERE PKID = @PKID"
                End If
                oCommand.CommandType = CommandType.Text
                ' Added in the order @HID, @PersonID, @PKID, so the RowUpdating handlers find
                ' PersonID at index 1 and PKID at index 2.
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@HID", DbType.UInt32, 0, "HID"))
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@PersonID", DbType.UInt32, 0, "PersonID"))
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@PKID", DbType.UInt32, 0, "PKID"))
                m_daReferredToStaff.UpdateCommand = oCommand

                ' Rows marked with DataRow.Delete, including the ones UpdateAdapters removes, are
                ' deleted by their PKID.
                oCommand = m_oDataClient.NewCommand(m_daReferredToStaff.SelectCommand.Connection)
                oCommand.CommandText = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID = @PKID"
                oCommand.CommandType = CommandType.Text
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@PKID", DbType.UInt32, 0, "PKID"))
                m_daReferredToStaff.DeleteCommand = oCommand

                ' Marks all loaded rows as unchanged. After this, DataSetHasChanges and HasChanges
                ' report only the edits the caller makes to the returned table.
                m_dsReferredToStaff.AcceptChanges()
            End If

            ' Callers edit this table directly. Nothing reaches the database until Update or
            ' UpdateAdapters runs.
            Return m_dsReferredToStaff.Tables(0)
        End Get
    End Property

    ''' <summary>
    ''' Mirrors ReferredToStaff, but keyed on OrganizationID. Its insert does not set RequestDate,
    ''' and it is likewise built only once, from the HID held on the first read.
    ''' </summary>
    Public ReadOnly Property ReferredToOrgs() As DataTable
        Get
            If m_dsReferredToOrgs Is Nothing Then
                m_dsReferredToOrgs = New DataSet
                Dim sql As String = "SELECT * FROM [People-Referrals-Orgs Junction] WHERE HID = " & m_iHID & " AND NOT isnull(OrganizationID) AND OrganizationID <> 0"

                m_daReferredToOrgs = m_oDataClient.DataAdapter(sql)
                m_daReferredToOrgs.MissingSchemaAction = MissingSchemaAction.Add

                m_daReferredToOrgs.Fill(m_dsReferredToOrgs)
                m_dsReferredToOrgs.Tables(0).Columns("PKID").AutoIncrement = True
                m_dsReferredToOrgs.Tables(0).Columns("PKID").AutoIncrementStep = 1
                m_dsReferredToOrgs.Tables(0).Columns("PKID").AutoIncrementSeed = 1

                Dim oCommand As IDbCommand = m_oDataClient.NewCommand(m_daReferredToOrgs.SelectCommand.Connection)
                ' In replica mode, inserted organisation rows get rNew and updated ones get
                ' rChange, with True concatenated as text. Both variants bind HID and
                ' OrganizationID from the row.
                If Me.m_bIsReplica Then
                    oCommand.CommandText = "INSERT INTO [People-Referrals-Orgs Junction] (HID, OrganizationID, rNew) VALUES (@HID, @OrganizationID, " & True & ")"
                Else
                    oCommand.CommandText = "INSERT INTO [People-Referrals-Orgs Junction] (HID, OrganizationID) VALUES (@HID, @OrganizationID)"
                End If
                oCommand.CommandType = CommandType.Text
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@HID", DbType.UInt32, 0, "HID"))
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@OrganizationID", DbType.UInt32, 0, "OrganizationID"))
                m_daReferredToOrgs.InsertCommand = oCommand

                oCommand = m_oDataClient.NewCommand(m_daReferredToOrgs.SelectCommand.Connection)
                If Me.m_bIsReplica Then
                    oCommand.CommandText = "UPDATE [People-Referrals-Orgs Junction] SET HID = @HID, OrganizationID = @OrganizationID, rChange = " & True & " WHERE PKID = @PKID"
                Else
                    oCommand.CommandText = "UPDATE [People-Referrals-Orgs Junction] SET HID = @HID, OrganizationID = @OrganizationID WHERE PKID = @PKID"
                End If
                oCommand.CommandType = CommandType.Text
                ' The order is @HID, @OrganizationID, @PKID, which the org RowUpdating handlers
                ' rely on by index.
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@HID", DbType.UInt32, 0, "HID"))
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@OrganizationID", DbType.UInt32, 0, "OrganizationID"))
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@PKID", DbType.UInt32, 0, "PKID"))
                m_daReferredToOrgs.UpdateCommand = oCommand

                oCommand = m_oDataClient.NewCommand(m_daReferredToOrgs.SelectCommand.Connection)
                oCommand.CommandText = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID = @PKID"
                oCommand.CommandType = CommandType.Text
                oCommand.Parameters.Add(m_oDataClient.NewParameter("@PKID", DbType.UInt32, 0, "PKID"))
                m_daReferredToOrgs.DeleteCommand = oCommand

                m_dsReferredToOrgs.AcceptChanges()
            End If

            Return m_dsReferredToOrgs.Tables(0)
        End Get
    End Property

    Public ReadOnly Property IsNew() As Boolean
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' Returns True as soon as the hash holds any entry. Otherwise it checks the staff list and
    ''' then the org list, but only the lists that have been read. Rows with a null ID are ignored
    ''' by DataSetHasChanges.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean
        Get
            Dim bHasChanges As Boolean = m_UpdateHash.Count > 0
            If bHasChanges Then
                Dim sColName As String
                For Each sColName In m_UpdateHash.Keys
                Next
            End If

            If Not (m_dsReferredToStaff Is Nothing) AndAlso Not bHasChanges Then
                bHasChanges = DataSetHasChanges(m_dsReferredToStaff, 0, "PersonID")
            End If
            If Not (m_dsReferredToOrgs Is Nothing) AndAlso Not bHasChanges Then
                bHasChanges = DataSetHasChanges(m_dsReferredToOrgs, 0, "OrganizationID")
            End If

            Return bHasChanges
        End Get
    End Property

    ''' <summary>
    ''' Set only by the constructor. It chooses the replica SQL in the junction lists, the rChange
    ''' step in Update and the rNew step in Add.
    ''' </summary>
    Private m_bIsReplica As Boolean = False
    ''' <summary>
    ''' The hash must be created here, because every property setter writes to it and would fail if
    ''' it were Nothing. A new object counts as new until Load, Add or Update succeeds.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        Me.m_oDataClient = _oDataClient
        Me.m_UpdateHash = New Hashtable
        Me.m_bIsReplica = _bIsReplica
        Me.m_bIsNew = True
    End Sub
    ''' <summary>
    ''' Writes m_iUserID directly rather than through UserID. The value is saved by Add, but no
    ''' UserID entry goes into the hash and no event is raised.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, ByVal userID As Integer)
        Me.New(_oDataClient, _bIsReplica)

        m_iUserID = userID
    End Sub

    ''' <summary>
    ''' These fields hold the adapter while UpdateAdapters has a RowUpdating handler attached. The
    ''' handlers are wired with AddHandler and RemoveHandler, not a Handles clause.
    ''' </summary>
    Private WithEvents tmpOleDbAdapater As OleDb.OleDbDataAdapter
    Private WithEvents tmpSqlDataAdapter As SqlClient.SqlDataAdapter

    ''' <summary> Handles and Ole updating event. </summary>
    Private Sub OleDbStaffUpdating(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbRowUpdatingEventArgs)
        If (e.StatementType = StatementType.Update) Then

            Dim sql As String

            ' ***************** stop processing change IF PersonID is DBNull
            If IsDBNull(e.Command.Parameters(1).Value) Then
                e.Status = UpdateStatus.SkipCurrentRow
                sql = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID=" & e.Command.Parameters(2).Value
                m_oDataClient.ExecuteScalar(sql)
            End If
            ' ***************** stop processing change IF PersonID is DBNull

        End If
    End Sub

    ''' <summary>
    ''' The OleDb counterpart for organisation rows. A row whose OrganizationID became null is
    ''' deleted by PKID instead of being updated.
    ''' </summary>
    Private Sub OleDbOrgUpdating(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbRowUpdatingEventArgs)
        If (e.StatementType = StatementType.Update) Then

            Dim sql As String

            ' ***************** stop processing change IF OrganizationID is DBNull
            If IsDBNull(e.Command.Parameters(1).Value) Then
                e.Status = UpdateStatus.SkipCurrentRow
                sql = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID=" & e.Command.Parameters(2).Value
                m_oDataClient.ExecuteScalar(sql)
            End If
            ' ***************** stop processing change IF OrganizationID is DBNull

        End If
    End Sub

    ''' <summary> Handles and Sql updating event. </summary>
    Private Sub SqlStaffUpdating(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlRowUpdatingEventArgs)
        If (e.StatementType = StatementType.Update) Then
            Dim sql As String

            ' ***************** stop processing change IF PersonID is DBNull
            If IsDBNull(e.Command.Parameters(1).Value) Then
                e.Status = UpdateStatus.SkipCurrentRow
                sql = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID=" & e.Command.Parameters(2).Value
                m_oDataClient.ExecuteScalar(sql)
            End If
            ' ***************** stop processing change IF PersonID is DBNull

        End If
    End Sub

    ''' <summary>
    ''' The SqlClient version of OleDbOrgUpdating.
    ''' </summary>
    Private Sub SqlOrgUpdating(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlRowUpdatingEventArgs)
        If (e.StatementType = StatementType.Update) Then
            Dim sql As String

            ' ***************** stop processing change IF OrganizationID is DBNull
            If IsDBNull(e.Command.Parameters(1).Value) Then
                e.Status = UpdateStatus.SkipCurrentRow
                sql = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID=" & e.Command.Parameters(2).Value
                m_oDataClient.ExecuteScalar(sql)
            End If
            ' ***************** stop processing change IF OrganizationID is DBNull

        End If
    End Sub

    ''' <summary>
    ''' Saves whichever junction lists have been read. Lists that were never read are skipped. For
    ''' each list it prunes rows, checks for changes, attaches a handler, runs Update, refills the
    ''' list, and then detaches the handler.
    ''' </summary>
    Public Sub UpdateAdapters()
        Try
            If Not (m_dsReferredToStaff Is Nothing) Then
                Dim staffIDs As List(Of Integer) = New List(Of Integer)
                ' Select() returns an array snapshot, so deleting rows inside the loop is allowed.
                ' Rows with a null PersonID, repeats of an earlier PersonID, and rows whose
                ' PersonID equals ReferralID are deleted. For example, with PersonIDs 4, 9, 4 and
                ' ReferralID 9, the first row is kept, the second is deleted as the ReferralID,
                ' and the third is deleted as a duplicate.
                For Each dr As DataRow In Me.ReferredToStaff.Select
                    If dr.IsNull("PersonID") OrElse staffIDs.Contains(Convert.ToInt32(dr("PersonID"))) OrElse Convert.ToInt32(dr("PersonID")) = ReferralID Then
                        dr.Delete()
                    Else
                        staffIDs.Add(CType(dr("PersonID"), Integer))
                    End If
                Next

                ' Pending deletions from the pruning loop count as changes here, so pruning alone
                ' is enough to trigger a save.
                If DataSetHasChanges(m_dsReferredToStaff, 0, "PersonID") Then
                    ' A handler is attached only for OleDb and SqlClient adapters. Other adapter
                    ' types save without the null-ID safeguard.
                    If TypeOf m_daReferredToStaff Is OleDb.OleDbDataAdapter Then
                        tmpOleDbAdapater = CType(m_daReferredToStaff, OleDb.OleDbDataAdapter)
                        AddHandler tmpOleDbAdapater.RowUpdating, AddressOf OleDbStaffUpdating
                    ElseIf TypeOf m_daReferredToStaff Is SqlClient.SqlDataAdapter Then
                        tmpSqlDataAdapter = CType(m_daReferredToStaff, SqlClient.SqlDataAdapter)
                        AddHandler tmpSqlDataAdapter.RowUpdating, AddressOf SqlStaffUpdating
                    End If

                    ' After the save, the table is cleared and refilled, so database-assigned
                    ' PKIDs replace the local auto-increment values and all rows return to the
                    ' unchanged state.
                    m_daReferredToStaff.Update(m_dsReferredToStaff)
                    m_dsReferredToStaff.Clear()
                    m_daReferredToStaff.Fill(m_dsReferredToStaff)

                    ' The handler is detached after every save, so later calls do not stack
                    ' handlers on the same adapter.
                    If TypeOf m_daReferredToStaff Is OleDb.OleDbDataAdapter Then
                        tmpOleDbAdapater = CType(m_daReferredToStaff, OleDb.OleDbDataAdapter)
                        RemoveHandler tmpOleDbAdapater.RowUpdating, AddressOf OleDbStaffUpdating
                    ElseIf TypeOf m_daReferredToStaff Is SqlClient.SqlDataAdapter Then
                        tmpSqlDataAdapter = CType(m_daReferredToStaff, SqlClient.SqlDataAdapter)
                        RemoveHandler tmpSqlDataAdapter.RowUpdating, AddressOf SqlStaffUpdating
                    End If
                End If
            End If


            If Not (m_dsReferredToOrgs Is Nothing) Then
                Dim orgIDs As List(Of Integer) = New List(Of Integer)
                ' The same pruning as for staff rows, by null or repeated OrganizationID. There is
                ' no check against ReferralID.
                For Each dr As DataRow In Me.ReferredToOrgs.Select
                    If dr.IsNull("OrganizationID") OrElse orgIDs.Contains(Convert.ToInt32(dr("OrganizationID"))) Then
                        dr.Delete()
                    Else
                        orgIDs.Add(CType(dr("OrganizationID"), Integer))
                    End If
                Next

                If DataSetHasChanges(m_dsReferredToOrgs, 0, "OrganizationID") Then

                    If TypeOf m_daReferredToOrgs Is OleDb.OleDbDataAdapter Then
                        tmpOleDbAdapater = CType(m_daReferredToOrgs, OleDb.OleDbDataAdapter)
                        AddHandler tmpOleDbAdapater.RowUpdating, AddressOf OleDbOrgUpdating
                    ElseIf TypeOf m_daReferredToOrgs Is SqlClient.SqlDataAdapter Then
                        tmpSqlDataAdapter = CType(m_daReferredToOrgs, SqlClient.SqlDataAdapter)
                        AddHandler tmpSqlDataAdapter.RowUpdating, AddressOf SqlOrgUpdating
                    End If

                    m_daReferredToOrgs.Update(m_dsReferredToOrgs)
                    m_dsReferredToOrgs.Clear()
                    m_daReferredToOrgs.Fill(m_dsReferredToOrgs)

                    If TypeOf m_daReferredToOrgs Is OleDb.OleDbDataAdapter Then
                        tmpOleDbAdapater = CType(m_daReferredToOrgs, OleDb.OleDbDataAdapter)
                        RemoveHandler tmpOleDbAdapater.RowUpdating, AddressOf OleDbOrgUpdating
                    ElseIf TypeOf m_daReferredToOrgs Is SqlClient.SqlDataAdapter Then
                        tmpSqlDataAdapter = CType(m_daReferredToOrgs, SqlClient.SqlDataAdapter)
                        RemoveHandler tmpSqlDataAdapter.RowUpdating, AddressOf SqlOrgUpdating
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Populates this object with data for a given record.
    ''' </summary>
    ''' <param name="_HID">The HID of the record to load.</param>
    Public Function Load(ByVal _HID As Integer) As Boolean
        Dim bRetVal As Boolean = False
        Dim sql As String
        Dim reader As IDataReader = Nothing
        Try

            sql = "SELECT * FROM [People-Services-Referrals Junction] WHERE HID=" & _HID
            reader = m_oDataClient.ExecuteReader(sql)
            If reader.Read() Then
                ' Fields are assigned directly rather than through the properties, so loading adds
                ' nothing to the hash and raises no events.
                If Not IsDBNull(reader("PersonID")) Then m_iPersonID = reader("PersonID")
                If Not IsDBNull(reader("ServiceID")) Then m_iServiceID = reader("ServiceID")
                If Not IsDBNull(reader("ReferralID")) Then m_iReferralID = reader("ReferralID")
                If Not IsDBNull(reader("ReferralName")) Then m_sReferralName = reader("ReferralName")
                If Not IsDBNull(reader("RequestDate")) Then m_dRequestDate = reader("RequestDate")
                If Not IsDBNull(reader("EndDate")) Then m_dEndDate = reader("EndDate")
                If Not IsDBNull(reader("Notes")) Then m_sNotes = reader("Notes")
                If Not IsDBNull(reader("UserID")) Then m_iUserID = reader("UserID")
                If Not IsDBNull(reader("OrganizationID")) Then m_iOrganizationID = reader("OrganizationID")
                If Not IsDBNull(reader("IncentiveID")) Then m_iIncentiveID = reader("IncentiveID")
                If Not IsDBNull(reader("ReasonID")) Then m_iReasonID = reader("ReasonID")
                If Not IsDBNull(reader("ProvisionID")) Then m_iProvisionID = reader("ProvisionID")
                If Not IsDBNull(reader("SiteID")) Then m_iSiteID = reader("SiteID")
                If Not IsDBNull(reader("FromOrganizationID")) Then m_iFromOrganizationID = reader("FromOrganizationID")
                If Not IsDBNull(reader("ReferralSourceID")) Then m_iReferralSourceID = reader("ReferralSourceID")
                If Not IsDBNull(reader("ReceiveInfo")) Then m_bReceiveInfo = reader("ReceiveInfo")
                If Not IsDBNull(reader("GrantID")) Then m_iGrantID = reader("GrantID")
                If Not IsDBNull(reader("HID")) Then m_iHID = reader("HID")
                If Not IsDBNull(reader("rNew")) Then m_brNew = reader("rNew")
                If Not IsDBNull(reader("rChange")) Then m_brChange = reader("rChange")
                If Not IsDBNull(reader("Hours")) Then m_dHours = reader("Hours")
                If Not IsDBNull(reader("AccessCode")) Then m_iAccessCode = reader("AccessCode")
                m_bIsNew = False
                bRetVal = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even if a column read throws.
            If Not reader Is Nothing AndAlso Not reader.IsClosed Then reader.Close()
            reader = Nothing
        End Try
        Return bRetVal
    End Function

    Public Overrides Function ToString() As String
        Return "GARVADOR.Core::cServiceReferral" & Environment.NewLine & _
        vbTab & "PersonID: " & PersonID & Environment.NewLine & _
        vbTab & "ServiceID: " & ServiceID & Environment.NewLine & _
        vbTab & "ReferralID: " & ReferralID & Environment.NewLine & _
        vbTab & "Referral Name: " & ReferralName & Environment.NewLine & _
        vbTab & "Request Date: " & RequestDate & Environment.NewLine & _
        vbTab & "End Date: " & EndDate & Environment.NewLine & _
        vbTab & "Notes: " & Notes & Environment.NewLine & _
        vbTab & "UserID: " & UserID & Environment.NewLine & _
        vbTab & "OrganizationID: " & OrganizationID & Environment.NewLine & _
        vbTab & "IncentiveID: " & IncentiveID & Environment.NewLine & _
        vbTab & "ReasonID: " & ReasonID & Environment.NewLine & _
        vbTab & "ProvisionID: " & ProvisionID & Environment.NewLine & _
        vbTab & "SiteID: " & SiteID & Environment.NewLine & _
        vbTab & "FromOrganizationID: " & FromOrganizationID & Environment.NewLine & _
        vbTab & "ReferralSourceID: " & ReferralSourceID & Environment.NewLine & _
        vbTab & "ReceiveInfo: " & ReceiveInfo & Environment.NewLine & _
        vbTab & "GrantID: " & GrantID & Environment.NewLine & _
        vbTab & "HID: " & HID & Environment.NewLine & _
        vbTab & "rNew: " & rNew & Environment.NewLine & _
        vbTab & "rChange: " & rChange & Environment.NewLine & _
        vbTab & "Hours: " & Hours & Environment.NewLine & _
        vbTab & "AccessCode: " & AccessCode & Environment.NewLine
    End Function

    ''' <summary>
    ''' Resets every field and the hash, but not the cached junction lists, the adapters, the data
    ''' client or the replica flag. No Changed events are raised.
    ''' </summary>
    Public Sub Clear()
        If Me.m_UpdateHash.Count > 0 Then Me.m_UpdateHash.Clear()
        m_iPersonID = 0
        m_iServiceID = 0
        m_iReferralID = 0
        m_sReferralName = Nothing
        m_dRequestDate = DateTime.MinValue
        m_dEndDate = DateTime.MinValue
        m_sNotes = Nothing
        m_iUserID = 0
        m_iOrganizationID = 0
        m_iIncentiveID = 0
        m_iReasonID = 0
        m_iProvisionID = 0
        m_iSiteID = 0
        m_iFromOrganizationID = 0
        m_iReferralSourceID = 0
        m_bReceiveInfo = 0
        m_iGrantID = 0
        m_iHID = 0
        m_brNew = 0
        m_brChange = 0
        m_dHours = 0
        m_iAccessCode = 0
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Updates member variables to the record identified by this object's
    ''' HID variable. All values are updated.
    ''' </summary>
    Public Function Update() As Boolean
        Dim bRetVal As Boolean = False
        Try
            If Me.HasChanges() Then
                ' In replica mode, a row that is not flagged as new gets rChange set through the
                ' property. This adds rChange to the hash before the SQL is built.
                If Me.m_bIsReplica AndAlso Not Me.m_brNew Then
                    rChange = True
                End If

                If Me.m_UpdateHash.Count > 0 Then
                    Dim DE As DictionaryEntry
                    Dim sql As String
                    Dim oEnum As IDictionaryEnumerator = Me.m_UpdateHash.GetEnumerator
                    sql = "UPDATE [People-Services-Referrals Junction] SET "
                    ' Each entry is written by type. Non-string numbers use invariant text (Hours
                    ' 2.5 becomes "2.5", and a True flag becomes -1). A MinValue date becomes
                    ' null, and other dates go through FormatDate. An empty or Nothing string
                    ' becomes null, and any other string is quoted.
                    While oEnum.MoveNext
                        DE = CType(oEnum.Entry, DictionaryEntry)
                        If Not (TypeOf DE.Value Is String) AndAlso IsNumeric(DE.Value) Then
                            sql = sql & DE.Key & "=" & Convert.ToString(DE.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
                        ElseIf Not (TypeOf DE.Value Is String) AndAlso IsDate(DE.Value) Then
                            If (DE.Value = Nothing OrElse DE.Value = DateTime.MinValue) Then
                                sql = sql & DE.Key & " = null, "
                            Else
                                sql = sql & DE.Key & " = " & m_oDataClient.FormatDate(DE.Value) & ", "
                            End If
                        ElseIf (DE.Key = "Notes" AndAlso DE.Value = "") OrElse (Not (TypeOf DE.Value Is String)) OrElse ((TypeOf DE.Value Is String) AndAlso DE.Value = String.Empty) Then
                            sql = sql & DE.Key & "=null, "
                        Else
                            sql = sql & DE.Key & "=" & CDataClientBase.Quote(DE.Value) & ", "
                        End If
                    End While
                    ' Removes the trailing ", " left by the last entry. For example, "SET
                    ' Notes='x', Hours=2, " becomes "SET Notes='x', Hours=2".
                    sql = sql.Remove(sql.Length - 2, 2)
                    sql = sql & " WHERE HID=" & Me.m_iHID
                    m_oDataClient.ExecuteNonQuery(sql)
                    ' The hash is cleared only after the statement succeeds. If ExecuteNonQuery
                    ' throws, the pending values stay in the hash and are sent again on the next
                    ' Update.
                    Me.m_UpdateHash.Clear()
                End If

                'update the adapters.
                Me.UpdateAdapters()

                Me.m_bIsNew = False
                bRetVal = True
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Deletes this object's record from the database.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim bRetVal As Boolean = False
        Try
            Dim sql As String

            sql = "DELETE FROM [People-Referrals-Orgs Junction] WHERE HID=" & HID
            m_oDataClient.ExecuteNonQuery(sql)

            sql = "DELETE FROM [People-Services-Referrals Junction] WHERE HID=" & HID
            m_oDataClient.ExecuteNonQuery(sql)

            Me.m_bIsNew = True
            bRetVal = True
        Catch ex As Exception
            Throw ex
        End Try
        Return bRetVal
    End Function

    ''' <summary>
    ''' Adds this object as a record to the database.
    ''' </summary>
    Public Function Add() As Boolean
        Dim bRetVal As Boolean = False
        Try
            ' Sets rNew through the property, so the flag is written by this insert. The hash
            ' entry this creates is cleared after the insert.
            If Me.m_bIsReplica Then Me.rNew = True
            Dim sql As String
            ' Every column is written from the fields, not from the hash. A zero ID, a MinValue
            ' date, Nothing or "" text, and zero Hours become Null. ReceiveInfo, rNew and rChange
            ' write 0 instead of Null, and True is written as -1.
            sql = "INSERT INTO [People-Services-Referrals Junction] " & _
            "(PersonID " & _
            ",ServiceID" & _
            ", ReferralID" & _
            ", ReferralName" & _
            ", RequestDate" & _
            ", EndDate" & _
            ", Notes" & _
            ", UserID" & _
            ", OrganizationID" & _
            ", IncentiveID" & _
            ", ReasonID" & _
            ", ProvisionID" & _
            ", SiteID" & _
            ", FromOrganizationID" & _
            ", ReferralSourceID" & _
            ", ReceiveInfo" & _
            ", GrantID" & _
            ", rNew" & _
            ", rChange" & _
            ", AccessCode" & _
            ", Hours) " & _
            "VALUES (" & _
            IIf(m_iPersonID <> 0, m_iPersonID, "Null") & _
            ", " & IIf(m_iServiceID <> 0, m_iServiceID, "Null") & _
            ", " & IIf(m_iReferralID <> 0, m_iReferralID, "Null") & _
            ", " & IIf(m_sReferralName <> Nothing, CDataClientBase.Quote(m_sReferralName), "Null") & _
            ", " & IIf(m_dRequestDate <> DateTime.MinValue, m_oDataClient.FormatDate(m_dRequestDate, False), "Null") & _
            ", " & IIf(m_dEndDate <> DateTime.MinValue, m_oDataClient.FormatDate(m_dEndDate, False), "Null") & _
            ", " & IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & _
            ", " & IIf(m_iUserID <> 0, m_iUserID, "Null") & _
            ", " & IIf(m_iOrganizationID <> 0, m_iOrganizationID, "Null") & _
            ", " & IIf(m_iIncentiveID <> 0, m_iIncentiveID, "Null") & _
            ", " & IIf(m_iReasonID <> 0, m_iReasonID, "Null") & _
            ", " & IIf(m_iProvisionID <> 0, m_iProvisionID, "Null") & _
            ", " & IIf(m_iSiteID <> 0, m_iSiteID, "Null") & _
            ", " & IIf(m_iFromOrganizationID <> 0, m_iFromOrganizationID, "Null") & _
            ", " & IIf(m_iReferralSourceID <> 0, m_iReferralSourceID, "Null") & _
            ", " & IIf(m_bReceiveInfo <> 0, m_bReceiveInfo, 0) & _
            ", " & IIf(m_iGrantID <> 0, m_iGrantID, "Null") & _
            ", " & IIf(m_brNew <> 0, m_brNew, 0) & _
            ", " & IIf(m_brChange <> 0, m_brChange, 0) & _
            ", " & IIf(m_iAccessCode <> 0, m_iAccessCode, "Null") & _
            ", " & IIf(m_dHours <> 0, m_dHours.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & _
            ")"
            ' The new record's HID is read back with the insert. The junction lists read later use
            ' this HID.
            m_iHID = m_oDataClient.ExecuteInsert(sql)
            ' Clears the pending edits made before the insert, so the next Update does not write
            ' them again. Any junction lists already cached were built from the previous HID.
            Me.m_UpdateHash.Clear()
            Me.m_bIsNew = False
            bRetVal = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bRetVal
    End Function
End Class
