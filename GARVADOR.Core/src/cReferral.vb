' Maps one row of the [People-Services-Referrals Junction] table, keyed by HID, to an editable
' object that can be loaded, inserted, updated and deleted. Each property setter that changes a
' value records the column name and new value in m_UpdateHash and raises a matching Changed event,
' and Update writes only those recorded columns. Load, Add and Update finish by emptying that hash
' and storing a hash of ToString as a baseline. Before writing, Update compares that baseline with
' a freshly loaded copy to detect that the row changed underneath. When built as a replica, Add
' sets rNew and Update sets rChange on rows not flagged rNew, while related organizations and
' staff are fetched lazily by HID.
Imports System.Text
Imports fenvibex.DataTools

Public Class cReferral
	Implements IDatabaseObject

#Region "Declarations"

	''' <summary>
	''' Hash of ToString taken at the last Load, Add or Update, and 0 after Clear; Update compares a
	''' fresh load's hash against it before writing.
	''' </summary>
	Private m_OriginalHashCode As Integer = 0

	''' <summary>
	''' Row key, set only by Load and by Add from the insert result; with no setter it never enters
	''' m_UpdateHash and Update never writes it.
	''' </summary>
	Private m_iHID As Integer = 0
	Private m_iPersonID As Integer = 0
	Private m_iServiceID As Integer = 0
	Private m_iReferralID As Integer = 0
	Private m_sReferralName As String = ""
	''' <summary>
	''' A Date left at Nothing is DateTime.MinValue; Add and Update both treat that value as no date
	''' and write null.
	''' </summary>
	Private m_dRequestDate As Date = Nothing
	Private m_dEndDate As Date = Nothing
	''' <summary>
	''' Nothing for a Decimal is 0, so an unset Hours is 0 and Add inserts it as Null.
	''' </summary>
	Private m_dHours As Decimal = Nothing
	Private m_sNotes As String = ""
	Private m_iUserID As Integer = 0
	Private m_iOrganizationID As Integer = 0
	Private m_iIncentiveID As Integer = 0
	Private m_iReasonID As Integer = 0
	Private m_iProvisionID As Integer = 0
	Private m_iSiteID As Integer = 0
	Private m_iFromOrganizationID As Integer = 0
	Private m_iReferralSourceID As Integer = 0
	Private m_bReceiveInfo As Boolean = False
	Private m_iGrantID As Integer = 0
	''' <summary>
	''' rNew and rChange are table columns used for replica flagging and are separate from m_bIsNew,
	''' which only tracks whether this object has a row yet.
	''' </summary>
	Private m_brNew As Boolean = False
	Private m_brChange As Boolean = False
	''' <summary>
	''' Passed on to the child collections, and decides whether Add sets rNew and Update sets
	''' rChange.
	''' </summary>
	Private m_bIsReplica As Boolean = False

	''' <summary>
	''' Each event fires only when a setter receives a value different from the current one, which
	''' includes Load, since it assigns columns through the setters.
	''' </summary>
	Public Event PersonIDChanged As EventHandler
	Public Event ServiceIDChanged As EventHandler
	Public Event ReferralIDChanged As EventHandler
	Public Event ReferralNameChanged As EventHandler
	Public Event RequestDateChanged As EventHandler
	Public Event EndDateChanged As EventHandler
	Public Event HoursChanged As EventHandler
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

	Private m_oDataClient As CDataClientBase
	''' <summary>
	''' Pending changes as column name to new value; keys are only added or overwritten, so each
	''' column appears once however often it is set.
	''' </summary>
	Private m_UpdateHash As Hashtable
	Private m_Organizations As cColReferralOrg
	Private m_Staff As cColReferralStaff
	Private m_bIsNew As Boolean
#End Region


#Region "Properties"
	'' Unique identifier for object
	Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
		Get
			' The database key doubles as the identifier, so every unsaved object reports 0.
			Return HID
		End Get
	End Property

	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
		' HID is copied first because Clear resets m_iHID to 0; an object with HID 0 has no row to
		' reload and is left untouched.
		Dim iHID As Integer

		If HID <> 0 Then
			iHID = HID
			Clear()
			Load(iHID)
		End If


	End Sub

	Public Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		' Equal field values give equal hashes, which is what the concurrency check in Update
		' relies on; Organizations and Staff are not in ToString and so never affect it.
		Return ToString.GetHashCode()
	End Function

	Public ReadOnly Property Organizations As cColReferralOrg
		Get
			' Built on first access with this object's data client and replica flag, and filled by
			' HID only once the referral has a row, so a new referral gets an empty collection;
			' Clear drops it so the next access rebuilds for the current HID.
			If m_Organizations Is Nothing Then
				m_Organizations = New cColReferralOrg(m_oDataClient, m_bIsReplica)
				If HID > 0 Then m_Organizations.CollectByReferralHID(HID)
			End If

			Return m_Organizations
		End Get
	End Property

	Public ReadOnly Property Staff As cColReferralStaff
		Get
			' Same lazy pattern as Organizations, including the empty collection while HID is 0.
			If m_Staff Is Nothing Then
				m_Staff = New cColReferralStaff(m_oDataClient, m_bIsReplica)
				If HID > 0 Then m_Staff.CollectByReferralHID(HID)
			End If

			Return m_Staff
		End Get
	End Property

	Public ReadOnly Property HID As Integer
		Get
			Return m_iHID
		End Get
	End Property

	Public Property PersonID As Integer
		Get
			Return m_iPersonID
		End Get
		Set(ByVal Value As Integer)
			' The hash entry is written after the field, so it always holds the latest value:
			' setting PersonID to 5 and then 7 leaves one entry, PersonID = 7.
			If m_iPersonID <> Value Then
				m_iPersonID = Value
				If m_UpdateHash.ContainsKey("PersonID") Then m_UpdateHash.Item("PersonID") = m_iPersonID Else m_UpdateHash.Add("PersonID", m_iPersonID)
				RaiseEvent PersonIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property ServiceID As Integer
		Get
			Return m_iServiceID
		End Get
		Set(ByVal Value As Integer)
			If m_iServiceID <> Value Then
				m_iServiceID = Value
				If m_UpdateHash.ContainsKey("ServiceID") Then m_UpdateHash.Item("ServiceID") = m_iServiceID Else m_UpdateHash.Add("ServiceID", m_iServiceID)
				RaiseEvent ServiceIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property ReferralID As Integer
		Get
			Return m_iReferralID
		End Get
		Set(ByVal Value As Integer)
			If m_iReferralID <> Value Then
				m_iReferralID = Value
				If m_UpdateHash.ContainsKey("ReferralID") Then m_UpdateHash.Item("ReferralID") = m_iReferralID Else m_UpdateHash.Add("ReferralID", m_iReferralID)
				RaiseEvent ReferralIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property ReferralName As String
		Get
			Return m_sReferralName
		End Get
		Set(ByVal Value As String)
			If m_sReferralName <> Value Then
				m_sReferralName = Value
				If m_UpdateHash.ContainsKey("ReferralName") Then m_UpdateHash.Item("ReferralName") = m_sReferralName Else m_UpdateHash.Add("ReferralName", m_sReferralName)
				RaiseEvent ReferralNameChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property RequestDate As Date
		Get
			Return m_dRequestDate
		End Get
		Set(ByVal Value As Date)
			If m_dRequestDate <> Value Then
				m_dRequestDate = Value
				If m_UpdateHash.ContainsKey("RequestDate") Then m_UpdateHash.Item("RequestDate") = m_dRequestDate Else m_UpdateHash.Add("RequestDate", m_dRequestDate)
				RaiseEvent RequestDateChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property EndDate As Date
		Get
			Return m_dEndDate
		End Get
		Set(ByVal Value As Date)
			If m_dEndDate <> Value Then
				m_dEndDate = Value
				If m_UpdateHash.ContainsKey("EndDate") Then m_UpdateHash.Item("EndDate") = m_dEndDate Else m_UpdateHash.Add("EndDate", m_dEndDate)
				RaiseEvent EndDateChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Hours As Decimal
		Get
			Return m_dHours
		End Get
		Set(ByVal Value As Decimal)
			If m_dHours <> Value Then
				m_dHours = Value
				If m_UpdateHash.ContainsKey("Hours") Then m_UpdateHash.Item("Hours") = m_dHours Else m_UpdateHash.Add("Hours", m_dHours)
				RaiseEvent HoursChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Notes As String
		Get
			Return m_sNotes
		End Get
		Set(ByVal Value As String)
			If m_sNotes <> Value Then
				m_sNotes = Value
				If m_UpdateHash.ContainsKey("Notes") Then m_UpdateHash.Item("Notes") = m_sNotes Else m_UpdateHash.Add("Notes", m_sNotes)
				RaiseEvent NotesChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property UserID As Integer
		Get
			Return m_iUserID
		End Get
		Set(ByVal Value As Integer)
			If m_iUserID <> Value Then
				m_iUserID = Value
				If m_UpdateHash.ContainsKey("UserID") Then m_UpdateHash.Item("UserID") = m_iUserID Else m_UpdateHash.Add("UserID", m_iUserID)
				RaiseEvent UserIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property OrganizationID As Integer
		Get
			Return m_iOrganizationID
		End Get
		Set(ByVal Value As Integer)
			If m_iOrganizationID <> Value Then
				m_iOrganizationID = Value
				If m_UpdateHash.ContainsKey("OrganizationID") Then m_UpdateHash.Item("OrganizationID") = m_iOrganizationID Else m_UpdateHash.Add("OrganizationID", m_iOrganizationID)
				RaiseEvent OrganizationIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property IncentiveID As Integer
		Get
			Return m_iIncentiveID
		End Get
		Set(ByVal Value As Integer)
			If m_iIncentiveID <> Value Then
				m_iIncentiveID = Value
				If m_UpdateHash.ContainsKey("IncentiveID") Then m_UpdateHash.Item("IncentiveID") = m_iIncentiveID Else m_UpdateHash.Add("IncentiveID", m_iIncentiveID)
				RaiseEvent IncentiveIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property ReasonID As Integer
		Get
			Return m_iReasonID
		End Get
		Set(ByVal Value As Integer)
			If m_iReasonID <> Value Then
				m_iReasonID = Value
				If m_UpdateHash.ContainsKey("ReasonID") Then m_UpdateHash.Item("ReasonID") = m_iReasonID Else m_UpdateHash.Add("ReasonID", m_iReasonID)
				RaiseEvent ReasonIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property ProvisionID As Integer
		Get
			Return m_iProvisionID
		End Get
		Set(ByVal Value As Integer)
			If m_iProvisionID <> Value Then
				m_iProvisionID = Value
				If m_UpdateHash.ContainsKey("ProvisionID") Then m_UpdateHash.Item("ProvisionID") = m_iProvisionID Else m_UpdateHash.Add("ProvisionID", m_iProvisionID)
				RaiseEvent ProvisionIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property SiteID As Integer
		Get
			Return m_iSiteID
		End Get
		Set(ByVal Value As Integer)
			If m_iSiteID <> Value Then
				m_iSiteID = Value
				If m_UpdateHash.ContainsKey("SiteID") Then m_UpdateHash.Item("SiteID") = m_iSiteID Else m_UpdateHash.Add("SiteID", m_iSiteID)
				RaiseEvent SiteIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property FromOrganizationID As Integer
		Get
			Return m_iFromOrganizationID
		End Get
		Set(ByVal Value As Integer)
			If m_iFromOrganizationID <> Value Then
				m_iFromOrganizationID = Value
				If m_UpdateHash.ContainsKey("FromOrganizationID") Then m_UpdateHash.Item("FromOrganizationID") = m_iFromOrganizationID Else m_UpdateHash.Add("FromOrganizationID", m_iFromOrganizationID)
				RaiseEvent FromOrganizationIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property ReferralSourceID As Integer
		Get
			Return m_iReferralSourceID
		End Get
		Set(ByVal Value As Integer)
			If m_iReferralSourceID <> Value Then
				m_iReferralSourceID = Value
				If m_UpdateHash.ContainsKey("ReferralSourceID") Then m_UpdateHash.Item("ReferralSourceID") = m_iReferralSourceID Else m_UpdateHash.Add("ReferralSourceID", m_iReferralSourceID)
				RaiseEvent ReferralSourceIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property ReceiveInfo As Boolean
		Get
			Return m_bReceiveInfo
		End Get
		Set(ByVal Value As Boolean)
			If m_bReceiveInfo <> Value Then
				m_bReceiveInfo = Value
				If m_UpdateHash.ContainsKey("ReceiveInfo") Then m_UpdateHash.Item("ReceiveInfo") = m_bReceiveInfo Else m_UpdateHash.Add("ReceiveInfo", m_bReceiveInfo)
				RaiseEvent ReceiveInfoChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property GrantID As Integer
		Get
			Return m_iGrantID
		End Get
		Set(ByVal Value As Integer)
			If m_iGrantID <> Value Then
				m_iGrantID = Value
				If m_UpdateHash.ContainsKey("GrantID") Then m_UpdateHash.Item("GrantID") = m_iGrantID Else m_UpdateHash.Add("GrantID", m_iGrantID)
				RaiseEvent GrantIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property rNew As Boolean
		Get
			Return m_brNew
		End Get
		Set(ByVal Value As Boolean)
			If m_brNew <> Value Then
				m_brNew = Value
				If m_UpdateHash.ContainsKey("rNew") Then m_UpdateHash.Item("rNew") = m_brNew Else m_UpdateHash.Add("rNew", m_brNew)
				RaiseEvent rNewChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property rChange As Boolean
		Get
			Return m_brChange
		End Get
		Set(ByVal Value As Boolean)
			If m_brChange <> Value Then
				m_brChange = Value
				If m_UpdateHash.ContainsKey("rChange") Then m_UpdateHash.Item("rChange") = m_brChange Else m_UpdateHash.Add("rChange", m_brChange)
				RaiseEvent rChangeChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property

	Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
		Get
			' Reverting a property to its loaded value keeps its entry, so HasChanges stays True
			' until Load, Add, Update or Clear empties the hash.
			Return m_UpdateHash.Count <> 0 ' HOpefully adds and removes won't throw off the count
		End Get
	End Property

#End Region

	''' <param name="_PersonID">The PersonID to attach this referral to (when creating a new record only)</param>
	Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, Optional ByVal _PersonID As Integer = 0, Optional _UserID As Integer = 0)

		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
		m_bIsReplica = _bIsReplica


		' A new object has HID 0 and counts as new until Add or a successful Load.
		m_bIsNew = True

		' PersonID and UserID go straight into the fields, bypassing the setters, so they raise no
		' event and are not pending changes; Add still inserts them because it reads the fields.
		' Zero or negative values keep the default 0.
		If _PersonID > 0 Then
			Me.m_iPersonID = _PersonID
		End If

		If _UserID > 0 Then
			Me.m_iUserID = _UserID
		End If

	End Sub


	Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
		Dim sSQL As String
		Dim oReader As IDataReader = Nothing
		Dim bSuccess As Boolean = False

		Try

			' Clearing first means columns that are null in the row keep their defaults instead of
			' earlier values, and cached child collections are dropped.
			Clear()

			sSQL = "SELECT * FROM [People-Services-Referrals Junction] WHERE HID= " & _HID
			oReader = m_oDataClient.ExecuteReader(sSQL)

			' With no matching row the object stays cleared, IsNew stays True and False is
			' returned.
			If oReader.Read Then

				' HID has no setter, so it is assigned to the field; the other columns go through
				' the setters and so fill m_UpdateHash and raise events.
				If Not IsDBNull(oReader.Item("HID")) Then m_iHID = oReader.Item("HID")
				If Not IsDBNull(oReader.Item("PersonID")) Then Me.PersonID = oReader.Item("PersonID")
				If Not IsDBNull(oReader.Item("ServiceID")) Then Me.ServiceID = oReader.Item("ServiceID")
				If Not IsDBNull(oReader.Item("ReferralID")) Then Me.ReferralID = oReader.Item("ReferralID")
				If Not IsDBNull(oReader.Item("ReferralName")) Then Me.ReferralName = oReader.Item("ReferralName")
				If Not IsDBNull(oReader.Item("RequestDate")) Then Me.RequestDate = oReader.Item("RequestDate")
				If Not IsDBNull(oReader.Item("EndDate")) Then Me.EndDate = oReader.Item("EndDate")
				If Not IsDBNull(oReader.Item("Hours")) Then Me.Hours = oReader.Item("Hours")
				If Not IsDBNull(oReader.Item("Notes")) Then Me.Notes = oReader.Item("Notes")
				If Not IsDBNull(oReader.Item("UserID")) Then Me.UserID = oReader.Item("UserID")
				If Not IsDBNull(oReader.Item("OrganizationID")) Then Me.OrganizationID = oReader.Item("OrganizationID")
				If Not IsDBNull(oReader.Item("IncentiveID")) Then Me.IncentiveID = oReader.Item("IncentiveID")
				If Not IsDBNull(oReader.Item("ReasonID")) Then Me.ReasonID = oReader.Item("ReasonID")
				If Not IsDBNull(oReader.Item("ProvisionID")) Then Me.ProvisionID = oReader.Item("ProvisionID")
				If Not IsDBNull(oReader.Item("SiteID")) Then Me.SiteID = oReader.Item("SiteID")
				If Not IsDBNull(oReader.Item("FromOrganizationID")) Then Me.FromOrganizationID = oReader.Item("FromOrganizationID")
				If Not IsDBNull(oReader.Item("ReferralSourceID")) Then Me.ReferralSourceID = oReader.Item("ReferralSourceID")
				If Not IsDBNull(oReader.Item("ReceiveInfo")) Then Me.ReceiveInfo = oReader.Item("ReceiveInfo")
				If Not IsDBNull(oReader.Item("GrantID")) Then Me.GrantID = oReader.Item("GrantID")
				If Not IsDBNull(oReader.Item("rNew")) Then Me.rNew = oReader.Item("rNew")
				If Not IsDBNull(oReader.Item("rChange")) Then Me.rChange = oReader.Item("rChange")


				' The setters above recorded every loaded column as a change; emptying the hash
				' makes the loaded state the clean baseline, and the snapshot is taken only after
				' all fields are set.
				Me.m_UpdateHash.Clear()
				Me.m_OriginalHashCode = Me.ToString.GetHashCode()
				Me.m_bIsNew = False

				bSuccess = True

			End If

		Catch ex As Exception
			Throw (ex)

		Finally

			' Runs on success, on a missing row and on an exception, so the reader is closed in
			' each case.
			If oReader IsNot Nothing AndAlso Not oReader.IsClosed Then oReader.Close()
			oReader = Nothing

		End Try

		Return bSuccess

	End Function

	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString

		' Every field is listed in a fixed order and this text feeds GetHashCode, so adding a
		' field here changes what the concurrency check in Update compares.
		With New StringBuilder

			.Append("GARVADOR.Core::cReferral" & Environment.NewLine)
			.Append("HID: " & Me.HID & Environment.NewLine)
			.Append("PersonID: " & Me.PersonID & Environment.NewLine)
			.Append("ServiceID: " & Me.ServiceID & Environment.NewLine)
			.Append("ReferralID: " & Me.ReferralID & Environment.NewLine)
			.Append("ReferralName: " & Me.ReferralName & Environment.NewLine)
			.Append("RequestDate: " & Me.RequestDate & Environment.NewLine)
			.Append("EndDate: " & Me.EndDate & Environment.NewLine)
			.Append("Hours: " & Me.Hours & Environment.NewLine)
			.Append("Notes: " & Me.Notes & Environment.NewLine)
			.Append("UserID: " & Me.UserID & Environment.NewLine)
			.Append("OrganizationID: " & Me.OrganizationID & Environment.NewLine)
			.Append("IncentiveID: " & Me.IncentiveID & Environment.NewLine)
			.Append("ReasonID: " & Me.ReasonID & Environment.NewLine)
			.Append("ProvisionID: " & Me.ProvisionID & Environment.NewLine)
			.Append("SiteID: " & Me.SiteID & Environment.NewLine)
			.Append("FromOrganizationID: " & Me.FromOrganizationID & Environment.NewLine)
			.Append("ReferralSourceID: " & Me.ReferralSourceID & Environment.NewLine)
			.Append("ReceiveInfo: " & Me.ReceiveInfo & Environment.NewLine)
			.Append("GrantID: " & Me.GrantID & Environment.NewLine)
			.Append("rNew: " & Me.rNew & Environment.NewLine)
			.Append("rChange: " & Me.rChange & Environment.NewLine)

			Return .ToString
		End With

	End Function

	Public Sub Clear() Implements IDatabaseObject.Clear

		' Dropping pending changes and the baseline together keeps HasChanges and the concurrency
		' check consistent with the reset fields.
		If m_UpdateHash.Count > 0 Then Me.m_UpdateHash.Clear()
		Me.m_OriginalHashCode = 0

		Me.m_iHID = 0
		Me.m_iPersonID = 0
		Me.m_iServiceID = 0
		Me.m_iReferralID = 0
		Me.m_sReferralName = ""
		Me.m_dRequestDate = Nothing
		Me.m_dEndDate = Nothing
		Me.m_dHours = Nothing
		Me.m_sNotes = ""
		Me.m_iUserID = 0
		Me.m_iOrganizationID = 0
		Me.m_iIncentiveID = 0
		Me.m_iReasonID = 0
		Me.m_iProvisionID = 0
		Me.m_iSiteID = 0
		Me.m_iFromOrganizationID = 0
		Me.m_iReferralSourceID = 0
		Me.m_bReceiveInfo = False
		Me.m_iGrantID = 0
		Me.m_brNew = False
		Me.m_brChange = False
		Me.m_Organizations = Nothing
		Me.m_Staff = Nothing

		' A cleared object counts as new, whatever it held before.
		Me.m_bIsNew = True

	End Sub

	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

		Dim sSQL As String
		Dim oUpdateEnum As IDictionaryEnumerator

		Dim bSuccess As Boolean = False

		' With no pending changes nothing is sent and False is returned; this also guarantees the
		' SET list below has at least one entry before its trailing comma is cut.
		If Me.HasChanges Then

			If CheckForDifferences Then

				' A second instance reads the current row; if it was changed since the baseline,
				' its ToString hash differs and UnderlyingDataHasChangedException is thrown before
				' any SQL is sent.
				Dim MyDupe As New cReferral(m_oDataClient, m_bIsReplica)
				MyDupe.Load(Me.HID)

				If MyDupe.GetHashCode <> m_OriginalHashCode Then Throw New UnderlyingDataHasChangedException

			End If

			Try

				' Flagging goes through the setter before the enumerator is taken, so rChange
				' enters the hash and is written in the same statement; changing the Hashtable
				' during the loop would invalidate the enumerator.
				If m_bIsReplica AndAlso Me.rNew = False Then

					Me.rChange = True

				End If

				oUpdateEnum = m_UpdateHash.GetEnumerator

				sSQL = "UPDATE [People-Services-Referrals Junction] SET "

				While oUpdateEnum.MoveNext()
					' Text is never treated as a number or a date, so a String value is
					' always written quoted.
					If IsNumeric(oUpdateEnum.Value) AndAlso Not TypeOf oUpdateEnum.Value Is String Then
						' Invariant culture fixes the decimal point, e.g. Hours 2.5 is written as
						' Hours = 2.5 whatever the current culture's separator.
						sSQL &= oUpdateEnum.Key & " = " & Convert.ToString(oUpdateEnum.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
					ElseIf IsDate(oUpdateEnum.Value) AndAlso Not TypeOf oUpdateEnum.Value Is String Then
						' A Date equal to Nothing is DateTime.MinValue, the same value as
						' #12:00:00 AM#, so a cleared EndDate becomes EndDate = null.
						If oUpdateEnum.Value = Nothing OrElse oUpdateEnum.Value = #12:00:00 AM# Then
							sSQL &= oUpdateEnum.Key & " = null, "
						Else
							sSQL &= oUpdateEnum.Key & " = " & m_oDataClient.FormatDate(oUpdateEnum.Value) & ", "
						End If
					ElseIf (oUpdateEnum.Key = "Notes" AndAlso oUpdateEnum.Value = "") OrElse (TryCast(oUpdateEnum.Value, String) = String.Empty) Then
						sSQL &= oUpdateEnum.Key & " = null, "

					Else
						' The remaining values, in practice non-empty strings, are passed through
						' Quote before being concatenated.
						sSQL &= oUpdateEnum.Key & " = " & CDataClientBase.Quote(oUpdateEnum.Value) & ", "
					End If
				End While

				' Drops the final ", ", e.g. a single change gives SET Notes = 'x' followed by the
				' WHERE clause.
				sSQL = sSQL.Remove(sSQL.Length - 2, 2)
				sSQL &= " WHERE HID=" & m_iHID

				m_oDataClient.ExecuteNonQuery(sSQL)

				' After a successful write the current values become the baseline for the next
				' Update.
				m_UpdateHash.Clear()
				m_OriginalHashCode = Me.ToString.GetHashCode()
				m_bIsNew = False

				bSuccess = True

			Catch ex As Exception
				Throw (ex)
			End Try
		End If


		Return bSuccess

	End Function

	Public Function Delete() As Boolean Implements IDatabaseObject.Delete

		Dim sSQL As String
		Dim bSuccess As Boolean = False

		Try

			' Deletes by the current HID; all fields, HID included, are kept and only IsNew
			' becomes True.
			sSQL = "DELETE FROM [People-Services-Referrals Junction] WHERE HID = " & m_iHID
			m_oDataClient.ExecuteNonQuery(sSQL)

			' Because the values are kept, a following Add would insert them again as a new row.
			m_bIsNew = True

			bSuccess = True

		Catch ex As Exception
			Throw (ex)
		End Try

		Return bSuccess

	End Function

	Public Function Add() As Boolean Implements IDatabaseObject.Add

		Dim sSQL As String
		Dim bSuccess As Boolean = False

		Try

			' Under a replica every inserted row is flagged rNew; the setter also records it in
			' m_UpdateHash, which is emptied once the insert succeeds.
			If m_bIsReplica Then
				Me.rNew = True
			End If

			sSQL = "INSERT INTO [People-Services-Referrals Junction] (PersonID, ServiceID, ReferralID, ReferralName, RequestDate, EndDate, Hours, Notes, UserID, OrganizationID, IncentiveID, ReasonID, ProvisionID, SiteID, FromOrganizationID, ReferralSourceID, ReceiveInfo, GrantID, rNew, rChange, "
			' The column list is built with a trailing ", " like the value list and trimmed at
			' once; the column order must match the order of the values below.
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)
			sSQL &= ") VALUES ("
			' Each zero ID is sent as Null, e.g. ServiceID 0 gives Null and 12 gives 12. IIf
			' evaluates both branches, so calls such as Quote and FormatDate run even when Null is
			' chosen.
			sSQL &= IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", "
			sSQL &= IIf(m_iServiceID <> 0, m_iServiceID, "Null") & ", "
			sSQL &= IIf(m_iReferralID <> 0, m_iReferralID, "Null") & ", "
			' Comparing a String with Nothing treats Nothing as "", so an empty name or note is
			' inserted as Null.
			sSQL &= IIf(m_sReferralName <> Nothing, CDataClientBase.Quote(m_sReferralName), "Null") & ", "
			sSQL &= IIf(m_dRequestDate <> Nothing, m_oDataClient.FormatDate(m_dRequestDate), "Null") & ", "
			sSQL &= IIf(m_dEndDate <> Nothing, m_oDataClient.FormatDate(m_dEndDate), "Null") & ", "
			' An Hours of 0 cannot be told apart from unset and is inserted as Null; invariant
			' culture keeps the decimal point.
			sSQL &= IIf(m_dHours <> Nothing, m_dHours.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", "
			sSQL &= IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
			sSQL &= IIf(m_iUserID <> 0, m_iUserID, "Null") & ", "
			sSQL &= IIf(m_iOrganizationID <> 0, m_iOrganizationID, "Null") & ", "
			sSQL &= IIf(m_iIncentiveID <> 0, m_iIncentiveID, "Null") & ", "
			sSQL &= IIf(m_iReasonID <> 0, m_iReasonID, "Null") & ", "
			sSQL &= IIf(m_iProvisionID <> 0, m_iProvisionID, "Null") & ", "
			sSQL &= IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", "
			sSQL &= IIf(m_iFromOrganizationID <> 0, m_iFromOrganizationID, "Null") & ", "
			sSQL &= IIf(m_iReferralSourceID <> 0, m_iReferralSourceID, "Null") & ", "
			' A False flag is written as 0 instead of Null.
			sSQL &= IIf(m_bReceiveInfo, m_bReceiveInfo, "0") & ", "
			sSQL &= IIf(m_iGrantID <> 0, m_iGrantID, "Null") & ", "
			sSQL &= IIf(m_brNew, m_brNew, "0") & ", "
			sSQL &= IIf(m_brChange, m_brChange, "0") & ", "

			sSQL &= ""

			' Trims the last value's ", " before the list is closed.
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)
			sSQL &= ")"

			' The new row's key is read back with the insert. Without it, Update and Delete on
			' this object would target HID 0.
			Me.m_iHID = m_oDataClient.ExecuteInsert(sSQL)

			' After the insert the object counts as existing, the pending changes are dropped, and
			' the baseline is taken with the new HID included.
			m_bIsNew = False
			m_UpdateHash.Clear()
			m_OriginalHashCode = Me.ToString.GetHashCode()

			bSuccess = True

		Catch ex As Exception
			Throw (ex)
		End Try

		Return bSuccess

	End Function

End Class
