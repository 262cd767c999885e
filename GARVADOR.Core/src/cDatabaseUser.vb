' Maps one row of the [Database Users] table onto a change-tracked object and writes it back with
' SQL built as strings. Load fills the fields through the property setters, then empties
' m_UpdateHash and stores a hash of ToString as the baseline. From then on, each setter that
' really changes a value records the column name and new value in m_UpdateHash and raises its
' Changed event. Update turns only those recorded columns into an UPDATE, after optionally
' reloading the row and comparing its hash with the baseline; Add inserts every field, and Delete
' removes the row by UserID. Calling GetUserName and then LoadFromUserName finds the row for the
' signed-in account.
Imports fenvibex.DataTools


Public Class cDatabaseUser
	Implements fenvibex.DataTools.IDatabaseObject

	''' <summary>
	''' Baseline from ToString().GetHashCode, taken after Load, Update and Add; Update compares a
	''' freshly loaded copy against it to detect edits made by others.
	''' </summary>
	Private m_OriginalHashCode As Integer = 0

	Private m_iUserID As Int32 = 0 ' Stores a value for the field UserID; -- Item_ID
	Private m_sEmployeeID As String = ""
	Private m_sInitials As String = ""
	Private m_sFirstName As String = ""
	Private m_sLastName As String = ""
	Private m_sUserName As String = ""
	Private m_iUserLevel As Int32 = 0
	Private m_iDefaultFormID As Int32 = 0
	Private m_dtDateEntered As DateTime = Nothing
	Private m_iFlags As Int32 = 0
	''' <summary>
	''' Holds a Boolean property as Int32; the getter turns any nonzero value into True.
	''' </summary>
	Private m_bActive As Int32 = 0
	''' <summary>
	''' Tells Add whether Active was ever assigned, so that an explicit False (0) can be told apart
	''' from a field nobody set.
	''' </summary>
	Private m_bActiveSet As Boolean = False
	Private m_sSSAID As String = ""
	Private m_bHighContrast As Int32 = 0

	Private m_sTitle As String = ""
	Private m_sDept As String = ""
	Private m_sOffice As String = ""
	Private m_sDesignation As String = ""
	Private m_sEmail As String = ""
	Private m_sOfficePhone As String = ""
	Private m_iGrantID As Int32 = 0

	Private m_bScreenReaderUser As Int32 = 0

	' events for data changes
	Public Event UserIDChanged As EventHandler ' delegate
	Public Event EmployeeIDChanged As EventHandler ' delegate
	Public Event InitialsChanged As EventHandler
	Public Event FirstNameChanged As EventHandler
	Public Event LastNameChanged As EventHandler
	Public Event UserNameChanged As EventHandler
	Public Event UserLevelChanged As EventHandler
	Public Event DefaultFormIDChanged As EventHandler
	Public Event DateEnteredChanged As EventHandler
	Public Event FlagsChanged As EventHandler
	Public Event ActiveChanged As EventHandler
	Public Event SSAIDChanged As EventHandler
	Public Event HighContrastChanged As EventHandler

	Public Event TitleChanged As EventHandler
	Public Event DeptChanged As EventHandler
	Public Event OfficeChanged As EventHandler
	Public Event DesignationChanged As EventHandler
	Public Event EmailChanged As EventHandler
	Public Event OfficePhoneChanged As EventHandler
	Public Event GrantIDChanged As EventHandler

	Public Event ScreenReaderUserChanged As EventHandler

	Private m_oDataClient As CDataClientBase
	''' <summary>
	''' Maps column name to pending value; keys are written straight into the UPDATE statement, so
	''' each key must match a real column name.
	''' </summary>
	Private m_UpdateHash As Hashtable
	Private m_bIsNew As Boolean

	''' <summary>
	''' Used by the instance GetUserName with a 100-space buffer; nSize is ByRef so the call can
	''' report the length it used.
	''' </summary>
	Public Declare Ansi Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByRef lpBuffer As String, ByRef nSize As Int32) As Int32

	''' <summary>
	''' Same value as UserID, so it stays 0 until Load or Add assigns it.
	''' </summary>
	Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
		Get
			Return UserID
		End Get
	End Property

	Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		' Hashes the ToString text, so two objects with equal field values give equal codes;
		' Update's concurrency check relies on this.
		Return ToString.GetHashCode
	End Function

	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
		' A UserID of 0 equals Nothing, so an object that was never loaded or added does nothing
		' here.
		If UserID <> Nothing Then
			' The id must be copied before Clear, because Clear zeroes m_iUserID.
			Dim UserID As Integer = Me.UserID ' get the current item id
			Clear() ' clear out all of the informaiton
			Load(UserID)
		End If
	End Sub

	''' <summary>
	''' Read-only from outside; it is set only by Load, Add and Clear.
	''' </summary>
	Public ReadOnly Property UserID() As Int32 ' Stores a value for the field UserID; -- Item_ID
		Get
			Return m_iUserID
		End Get
	End Property

	Public Property EmployeeID() As String
		Get
			Return m_sEmployeeID
		End Get
		Set(ByVal _EmployeeID As String)
			' Every setter follows this pattern: an equal value is a no-op, so it leaves no
			' pending update and raises no event.
			If m_sEmployeeID <> _EmployeeID Then
				m_sEmployeeID = _EmployeeID

				' A second change to the same column overwrites the pending value, so Update
				' writes only the latest one.
				If m_UpdateHash.ContainsKey("EmployeeID") Then
					m_UpdateHash.Item("EmployeeID") = m_sEmployeeID
				Else
					m_UpdateHash.Add("EmployeeID", m_sEmployeeID)
				End If

				RaiseEvent EmployeeIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Initials() As String
		Get
			Return m_sInitials
		End Get
		Set(ByVal _Initials As String)
			If m_sInitials <> _Initials Then
				m_sInitials = _Initials

				If m_UpdateHash.ContainsKey("Initials") Then
					m_UpdateHash.Item("Initials") = m_sInitials
				Else
					m_UpdateHash.Add("Initials", m_sInitials)
				End If

				RaiseEvent InitialsChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property FirstName() As String
		Get
			Return m_sFirstName
		End Get
		Set(ByVal _FirstName As String)
			If m_sFirstName <> _FirstName Then
				m_sFirstName = _FirstName

				If m_UpdateHash.ContainsKey("FirstName") Then
					m_UpdateHash.Item("FirstName") = m_sFirstName
				Else
					m_UpdateHash.Add("FirstName", m_sFirstName)
				End If

				RaiseEvent FirstNameChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property LastName() As String
		Get
			Return m_sLastName
		End Get
		Set(ByVal _LastName As String)
			If m_sLastName <> _LastName Then
				m_sLastName = _LastName

				If m_UpdateHash.ContainsKey("LastName") Then
					m_UpdateHash.Item("LastName") = m_sLastName
				Else
					m_UpdateHash.Add("LastName", m_sLastName)
				End If

				RaiseEvent LastNameChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property UserName() As String
		Get
			Return m_sUserName
		End Get
		Set(ByVal _UserName As String)
			If m_sUserName <> _UserName Then
				m_sUserName = _UserName

				If m_UpdateHash.ContainsKey("UserName") Then
					m_UpdateHash.Item("UserName") = m_sUserName
				Else
					m_UpdateHash.Add("UserName", m_sUserName)
				End If

				RaiseEvent UserNameChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property UserLevel() As Int32
		Get
			Return m_iUserLevel
		End Get
		Set(ByVal _UserLevel As Int32)
			If m_iUserLevel <> _UserLevel Then
				m_iUserLevel = _UserLevel

				If m_UpdateHash.ContainsKey("UserLevel") Then
					m_UpdateHash.Item("UserLevel") = m_iUserLevel
				Else
					m_UpdateHash.Add("UserLevel", m_iUserLevel)
				End If

				RaiseEvent UserLevelChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property DefaultFormID() As Int32
		Get
			Return m_iDefaultFormID
		End Get
		Set(ByVal _DefaultFormID As Int32)
			If m_iDefaultFormID <> _DefaultFormID Then
				m_iDefaultFormID = _DefaultFormID

				If m_UpdateHash.ContainsKey("DefaultFormID") Then
					m_UpdateHash.Item("DefaultFormID") = m_iDefaultFormID
				Else
					m_UpdateHash.Add("DefaultFormID", m_iDefaultFormID)
				End If

				RaiseEvent DefaultFormIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	''' <summary>
	''' DateTime Nothing is DateTime.MinValue, and Update writes that value as null.
	''' </summary>
	Public Property DateEntered() As DateTime
		Get
			Return m_dtDateEntered
		End Get
		Set(ByVal _DateEntered As DateTime)
			If m_dtDateEntered <> _DateEntered Then
				m_dtDateEntered = _DateEntered

				If m_UpdateHash.ContainsKey("DateEntered") Then
					m_UpdateHash.Item("DateEntered") = m_dtDateEntered
				Else
					m_UpdateHash.Add("DateEntered", m_dtDateEntered)
				End If

				RaiseEvent DateEnteredChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Flags() As Int32
		Get
			Return m_iFlags
		End Get
		Set(ByVal _Flags As Int32)
			If m_iFlags <> _Flags Then
				m_iFlags = _Flags

				If m_UpdateHash.ContainsKey("Flags") Then
					m_UpdateHash.Item("Flags") = m_iFlags
				Else
					m_UpdateHash.Add("Flags", m_iFlags)
				End If

				RaiseEvent FlagsChanged(Me, New EventArgs)
			End If
		End Set
	End Property
	''' <summary>
	''' Reading converts the Int32 field to Boolean, so any nonzero stored value reads as True.
	''' </summary>
	Public Property Active() As Boolean
		Get
			Return m_bActive
		End Get
		Set(ByVal _Active As Boolean)
			' Marked even when the value is unchanged, so Active = False on a new object still
			' counts as set for Add.
			m_bActiveSet = True
			If m_bActive <> _Active Then
				' Under VB conversion True is held as -1 and False as 0, and that Int32 is what
				' goes into m_UpdateHash, so Update writes it unquoted as a number.
				m_bActive = _Active

				If m_UpdateHash.ContainsKey("Active") Then
					m_UpdateHash.Item("Active") = m_bActive
				Else
					m_UpdateHash.Add("Active", m_bActive)
				End If

				RaiseEvent ActiveChanged(Me, New EventArgs)
			End If
		End Set
	End Property
	Public Property SSAID() As String
		Get
			Return m_sSSAID
		End Get
		Set(ByVal _SSAID As String)
			If m_sSSAID <> _SSAID Then
				m_sSSAID = _SSAID

				If m_UpdateHash.ContainsKey("SSAID") Then
					m_UpdateHash.Item("SSAID") = m_sSSAID
				Else
					m_UpdateHash.Add("SSAID", m_sSSAID)
				End If

				RaiseEvent SSAIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property
	''' <summary>
	''' Boolean over an Int32 field like Active, but with no set-tracking flag; Add writes 0 when it
	''' is 0.
	''' </summary>
	Public Property HighContrast() As Boolean
		Get
			Return m_bHighContrast
		End Get
		Set(ByVal _HighContrast As Boolean)
			If m_bHighContrast <> _HighContrast Then
				m_bHighContrast = _HighContrast

				If m_UpdateHash.ContainsKey("HighContrast") Then
					m_UpdateHash.Item("HighContrast") = m_bHighContrast
				Else
					m_UpdateHash.Add("HighContrast", m_bHighContrast)
				End If

				RaiseEvent HighContrastChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Title() As String
		Get
			Return m_sTitle
		End Get
		Set(ByVal _Title As String)
			If m_sTitle <> _Title Then
				m_sTitle = _Title

				If m_UpdateHash.ContainsKey("Title") Then
					m_UpdateHash.Item("Title") = m_sTitle
				Else
					m_UpdateHash.Add("Title", m_sTitle)
				End If

				RaiseEvent TitleChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Dept() As String
		Get
			Return m_sDept
		End Get
		Set(ByVal _Dept As String)
			If m_sDept <> _Dept Then
				m_sDept = _Dept

				If m_UpdateHash.ContainsKey("Dept") Then
					m_UpdateHash.Item("Dept") = m_sDept
				Else
					m_UpdateHash.Add("Dept", m_sDept)
				End If

				RaiseEvent DeptChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Office() As String
		Get
			Return m_sOffice
		End Get
		Set(ByVal _Office As String)
			If m_sOffice <> _Office Then
				m_sOffice = _Office

				If m_UpdateHash.ContainsKey("Office") Then
					m_UpdateHash.Item("Office") = m_sOffice
				Else
					m_UpdateHash.Add("Office", m_sOffice)
				End If

				RaiseEvent OfficeChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Designation() As String
		Get
			Return m_sDesignation
		End Get
		Set(ByVal _Designation As String)
			If m_sDesignation <> _Designation Then
				m_sDesignation = _Designation

				If m_UpdateHash.ContainsKey("Designation") Then
					' Records the argument, which is the same value just stored in m_sDesignation.
					m_UpdateHash.Item("Designation") = _Designation
				Else
					m_UpdateHash.Add("Designation", _Designation)
				End If

				RaiseEvent DesignationChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Email() As String
		Get
			Return m_sEmail
		End Get
		Set(ByVal _Email As String)
			If m_sEmail <> _Email Then
				m_sEmail = _Email

				If m_UpdateHash.ContainsKey("Email") Then
					m_UpdateHash.Item("Email") = m_sEmail
				Else
					m_UpdateHash.Add("Email", m_sEmail)
				End If

				RaiseEvent EmailChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property OfficePhone() As String
		Get
			Return m_sOfficePhone
		End Get
		Set(ByVal _OfficePhone As String)
			If m_sOfficePhone <> _OfficePhone Then
				m_sOfficePhone = _OfficePhone

				If m_UpdateHash.ContainsKey("OfficePhone") Then
					m_UpdateHash.Item("OfficePhone") = m_sOfficePhone
				Else
					m_UpdateHash.Add("OfficePhone", m_sOfficePhone)
				End If

				RaiseEvent OfficePhoneChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property GrantID() As Int32
		Get
			Return m_iGrantID
		End Get
		Set(ByVal value As Int32)
			If m_iGrantID <> value Then
				m_iGrantID = value

				If m_UpdateHash.ContainsKey("GrantID") Then
					m_UpdateHash.Item("GrantID") = value
				Else
					m_UpdateHash.Add("GrantID", m_iGrantID)
				End If

				RaiseEvent GrantIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	''' <summary>
	''' Boolean over an Int32 field; Add writes this field as is, without a Null case.
	''' </summary>
	Public Property ScreenReaderUser() As Boolean
		Get
			Return m_bScreenReaderUser
		End Get
		Set(ByVal _ScreenReaderUser As Boolean)
			If m_bScreenReaderUser <> _ScreenReaderUser Then
				m_bScreenReaderUser = _ScreenReaderUser

				If m_UpdateHash.ContainsKey("ScreenReaderUser") Then
					m_UpdateHash.Item("ScreenReaderUser") = m_bScreenReaderUser
				Else
					m_UpdateHash.Add("ScreenReaderUser", m_bScreenReaderUser)
				End If

				RaiseEvent ScreenReaderUserChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	' check to see if anything has changed
	Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property

	Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
		Get
			' True after any real change since the last Load, Update or Add, including changes on
			' an object that is still new.
			Return (m_UpdateHash.Count <> 0)
		End Get
	End Property

	''' <summary>
	''' Shared helper: runs two scalar queries by id and leaves every instance untouched; the
	''' results go to FormatName as objects.
	''' </summary>
	Public Shared Function GetName(ByRef dataClient As CDataClientBase, ByVal UserID As Integer, Optional ByVal lastNameFirst As Boolean = False) As String
		Dim firstName As Object = dataClient.ExecuteScalar("Select FirstName from [Database Users] where UserID = " & UserID.ToString)
		Dim lastName As Object = dataClient.ExecuteScalar("Select LastName from [Database Users] where UserID = " & UserID.ToString)
		Return fenvibex.DataTools.StringFormatting.FormatName(firstName, lastName, lastNameFirst)
	End Function

	Public Sub New(ByRef _oDataClient As CDataClientBase)
		m_oDataClient = _oDataClient
		' Must exist before any setter runs, since every setter writes into it.
		m_UpdateHash = New Hashtable
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Fills m_sUserName directly, not through the property, so no pending update is recorded and
	''' no UserNameChanged event is raised.
	''' </summary>
	Public Function GetUserName() As Boolean
		Dim sUserName As String

		Dim bRetVal As Boolean = False
		Try

			' A 100-character buffer; the API writes the name followed by a null character.
			sUserName = New [String](" "c, 100)
			Dim lSize As Int32 = 100
			Try
				GetUserName(sUserName, lSize)
				' Keeps only the characters before the first null, dropping the terminator and the
				' leftover spaces.
				m_sUserName = sUserName.Substring(0, sUserName.IndexOf(Microsoft.VisualBasic.ChrW(0)))
			Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is Runtime.InteropServices.MarshalDirectiveException
				' No advapi32 here (Mono off Windows): the platform's own login name.
				m_sUserName = Environment.UserName
			End Try
			' The result is True only when a non-empty name was found, by either path.
			If m_sUserName <> "" Then
				bRetVal = True
			End If
		Catch ex As Exception
			Throw ex
		End Try
		Return bRetVal
	End Function

	''' <summary>
	''' Relies on m_sUserName already being filled, usually by GetUserName; with an empty name it
	''' returns False without running a query.
	''' </summary>
	Public Function LoadFromUserName() As Boolean

		Dim bRetVal As Boolean = False
		Try
			If m_sUserName <> "" Then
				Dim sSQL As String
				sSQL = "SELECT [Database Users].UserID " & _
													"FROM [Database Users] " & _
													"WHERE ((([Database Users].UserName)=" & CDataClientBase.Quote(m_sUserName) & "))"

				' The scalar result is converted to Int32, and that id is handed to Load.
				Dim iUserID As Int32 = m_oDataClient.ExecuteScalar(sSQL)

				bRetVal = Load(iUserID)
			End If
		Catch ex As Exception
			Throw ex
		End Try
		Return bRetVal

	End Function

	''' <summary>
	''' Returns False and leaves the object untouched when no row matches; otherwise it fills the
	''' fields and makes the row the new baseline.
	''' </summary>
	Public Function Load(ByVal _UserID As Int32) As Boolean Implements IDatabaseObject.Load
		Dim bRetVal As Boolean = False

		Dim sSQL As String
		Dim oReader As IDataReader = Nothing

		Try
			sSQL = "SELECT * FROM [Database Users] WHERE UserID=" & _UserID

			oReader = m_oDataClient.ExecuteReader(sSQL)
			' Only the first row is read; UserID selects at most one user.
			If oReader.Read Then
				If Not IsDBNull(oReader("UserID")) Then
					' Set on the field directly, and before DefaultFormID, whose clean-up query
					' needs this id.
					m_iUserID = CInt(oReader("UserID")) ' Stores a value for the field UserID; -- Item_ID
				End If

				If Not IsDBNull(oReader("EmployeeID")) Then
					' The setters record into m_UpdateHash here, which is why the hash is cleared
					' at the end. A DBNull column keeps the field's prior value, so ReLoad clears
					' the object first.
					EmployeeID = CStr(oReader("EmployeeID"))
				End If

				If Not IsDBNull(oReader("Initials")) Then
					Initials = CStr(oReader("Initials"))
				End If


				If Not IsDBNull(oReader("FirstName")) Then
					FirstName = CStr(oReader("FirstName"))
				End If

				If Not IsDBNull(oReader("LastName")) Then
					LastName = CStr(oReader("LastName"))
				End If

				If Not IsDBNull(oReader("UserName")) Then
					UserName = CStr(oReader("UserName"))
				End If

				If Not IsDBNull(oReader("UserLevel")) Then
					UserLevel = CInt(oReader("UserLevel"))
				End If

				If Not IsDBNull(oReader("DefaultFormID")) Then
					' A DefaultFormID that is not a value of GARVADORFormIDs is set to null in the
					' table itself, and the property keeps its previous value.
					If [Enum].IsDefined(GetType(Constants.GARVADORFormIDs), ([Convert].ToInt64(oReader("DefaultFormID")))) Then
						DefaultFormID = CInt(oReader("DefaultFormID"))
					Else
						m_oDataClient.ExecuteNonQuery("update [Database Users] set DefaultFormID = null where UserID = " & m_iUserID.ToString)
					End If
				End If

				If Not IsDBNull(oReader("DateEntered")) Then
					DateEntered = CDate(oReader("DateEntered"))
				End If

				If Not IsDBNull(oReader("Flags")) Then
					Flags = CInt(oReader("Flags"))
				End If

				If Not IsDBNull(oReader("Active")) Then
					Active = CBool(oReader("Active"))
				End If
				If Not IsDBNull(oReader("SSAID")) Then
					SSAID = CStr(oReader("SSAID"))
				End If
				If Not IsDBNull(oReader("HighContrast")) Then
					HighContrast = CBool(oReader("HighContrast"))
				End If

				If Not IsDBNull(oReader("ScreenReaderUser")) Then
					ScreenReaderUser = CBool(oReader("ScreenReaderUser"))
				End If

				If Not IsDBNull(oReader("Title")) Then
					Title = CStr(oReader("Title"))
				End If

				If Not IsDBNull(oReader("Dept")) Then
					Dept = CStr(oReader("Dept"))
				End If

				If Not IsDBNull(oReader("Office")) Then
					Office = CStr(oReader("Office"))
				End If

				If Not IsDBNull(oReader("Designation")) Then
					Designation = CStr(oReader("Designation"))
				End If

				If Not IsDBNull(oReader("Email")) Then
					Email = CStr(oReader("Email"))
				End If

				If Not IsDBNull(oReader("OfficePhone")) Then
					' The stored text is first passed through MakeNumeric, so the object may hold
					' a different string than the column.
					OfficePhone = fenvibex.DataTools.StringFormatting.MakeNumeric(CStr(oReader("OfficePhone")))
				End If

				If Not IsDBNull(oReader("GrantID")) Then
					GrantID = CInt(oReader("GrantID"))
				End If

				' Clearing after all the setters means a freshly loaded object reports no changes.
				m_UpdateHash.Clear()
				' Taken last, so the baseline reflects every field just read.
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False

				bRetVal = True
			End If
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on exception alike, so the reader is never left open.
			If oReader IsNot Nothing AndAlso Not oReader.IsClosed Then
				oReader.Close()
			End If
			oReader = Nothing
		End Try

		Return bRetVal
	End Function

	''' <summary>
	''' Lists every field, one per line. Both GetHashCode and the concurrency baseline depend on it,
	''' so a field added here widens Update's check, and a field left out goes unnoticed by it.
	''' </summary>
	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
		Dim sInfo As String

		sInfo = "GARVADOR.Core::cDatabaseUser" & Environment.NewLine & _
													vbTab & "UserID: " & m_iUserID & Environment.NewLine & _
													vbTab & "EmployeeID: " & m_sEmployeeID & Environment.NewLine & _
													vbTab & "Initials: " & m_sInitials & Environment.NewLine & _
													vbTab & "FirstName: " & m_sFirstName & Environment.NewLine & _
													vbTab & "LastName: " & m_sLastName & Environment.NewLine & _
													vbTab & "UserName: " & m_sUserName & Environment.NewLine & _
													vbTab & "UserLevel: " & m_iUserLevel & Environment.NewLine & _
													vbTab & "DefaultFormID: " & m_iDefaultFormID & Environment.NewLine & _
													vbTab & "DateEntered: " & m_dtDateEntered & Environment.NewLine & _
													vbTab & "Flags: " & m_iFlags & Environment.NewLine & _
													vbTab & "Active: " & m_bActive & Environment.NewLine & _
													vbTab & "SSAID: " & m_sSSAID & Environment.NewLine & _
													vbTab & "HighContrast: " & m_bHighContrast & Environment.NewLine & _
													vbTab & "ScreenReaderUser: " & m_bScreenReaderUser & Environment.NewLine & _
													vbTab & "Title: " & m_sTitle & Environment.NewLine & _
													vbTab & "Dept: " & m_sDept & Environment.NewLine & _
													vbTab & "Office: " & m_sOffice & Environment.NewLine & _
													vbTab & "Designation: " & m_sDesignation & Environment.NewLine & _
													vbTab & "Email: " & m_sEmail & Environment.NewLine & _
													vbTab & "OfficePhone: " & m_sOfficePhone & Environment.NewLine & _
													vbTab & "GrantID: " & m_iGrantID & Environment.NewLine

		Return sInfo
	End Function

	Public Sub Clear() Implements IDatabaseObject.Clear
		' Empties pending changes without writing them, so any unsaved edits are lost.
		If (m_UpdateHash.Count > 0) Then
			m_UpdateHash.Clear()
		End If

		' Strings become Nothing here rather than "", and VB string comparison treats the two as
		' equal. No Changed events are raised.
		m_iUserID = Nothing ' null out the user id from the object
		m_sEmployeeID = Nothing
		m_sInitials = Nothing
		m_sFirstName = Nothing
		m_sLastName = Nothing
		m_sUserName = Nothing
		m_iUserLevel = Nothing
		m_iDefaultFormID = Nothing
		m_dtDateEntered = Nothing
		m_iFlags = Nothing
		m_bActive = Nothing
		' Reset so that a later Add on the cleared object writes Active as 1.
		m_bActiveSet = False
		m_sSSAID = Nothing
		m_bHighContrast = Nothing

		m_sTitle = Nothing
		m_sDept = Nothing
		m_sOffice = Nothing
		m_sDesignation = Nothing
		m_sEmail = Nothing
		m_sOfficePhone = Nothing
		m_iGrantID = Nothing
		m_OriginalHashCode = Nothing
		' Marks the object as new again, as the constructor does.
		m_bIsNew = True

	End Sub

	''' <summary>
	''' Returns False without touching the database when nothing is pending.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
		Dim bRetVal As Boolean = False

		Dim cNewLoad As cDatabaseUser
		Dim sSQL As String
		Dim objIterate As IDictionaryEnumerator

		Try
			If HasChanges Then
				If CheckForDifferences Then
					' A second object on the same data client reads the current row, so it can be
					' compared without disturbing this one.
					cNewLoad = New cDatabaseUser(m_oDataClient)

					'load the info
					cNewLoad.Load(Me.UserID)

					'compare for differences
					If cNewLoad.GetHashCode <> m_OriginalHashCode Then
						' Stops the write when the row's current ToString hash differs from the
						' baseline taken at the last Load, Update or Add.
						Throw (New UnderlyingDataHasChangedException)
					End If
				End If

				' Hashtable order is not fixed, so the SET clauses may come out in any order.
				objIterate = m_UpdateHash.GetEnumerator

				sSQL = "UPDATE [Database Users] SET "

				While objIterate.MoveNext
					' Tested in this order: numbers, then dates, then strings. String values are
					' always written quoted, even when they look numeric or like dates.
					If Not TypeOf objIterate.Value Is String AndAlso IsNumeric(objIterate.Value) Then
						' For example, UserLevel=3 is appended as "UserLevel=3, ".
						sSQL = sSQL & objIterate.Key & "=" & objIterate.Value & ", "
					ElseIf Not TypeOf objIterate.Value Is String AndAlso IsDate(objIterate.Value) Then
						' The default DateTime is written as null instead of a date.
						If objIterate.Value = Nothing OrElse objIterate.Value = DateTime.MinValue Then
							sSQL = sSQL & objIterate.Key & " = null, "
						Else
							sSQL = sSQL & objIterate.Key & " = " & m_oDataClient.FormatDate(objIterate.Value) & ", "
						End If
					ElseIf objIterate.Key = "Notes" AndAlso objIterate.Value = "" OrElse TryCast(objIterate.Value, String) = [String].Empty Then
						sSQL = sSQL & objIterate.Key & " = null, "
					Else
						sSQL = sSQL & objIterate.Key & " = " & CDataClientBase.Quote(CStr(objIterate.Value)) & ", "
					End If
				End While

				' Removes the final ", " left by the loop; HasChanges guarantees at least one
				' clause exists.
				sSQL = sSQL.Remove(sSQL.Length - 2, 2)

				' For example, with UserID 7 the statement ends "... GrantID=2 WHERE UserID=7".
				sSQL = sSQL & " WHERE UserID=" & m_iUserID

				' A row no longer there keeps the changes.
				If m_oDataClient.ExecuteNonQuery(sSQL) <> 1 Then Return False

				' Done only after exactly one row was updated, so the new baseline matches what
				' was written.
				m_UpdateHash.Clear()
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False

				bRetVal = True
			End If
		Catch ex As Exception
			Throw ex
		End Try

		Return bRetVal
	End Function

	''' <summary>
	''' Returns True whenever the statement raises no exception, whether or not a row was removed.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		'NOTE:  We shouldn't need to delete users.  We should just inactivate them.
		Dim bRetVal As Boolean = False

		Dim sSQL As String

		Try
			sSQL = "DELETE FROM [Database Users] WHERE UserID=" & UserID

			m_oDataClient.ExecuteNonQuery(sSQL)
			' The fields and m_iUserID are kept, so a later Add inserts the same data as a new row
			' with a new UserID.
			m_bIsNew = True

			bRetVal = True
		Catch ex As Exception
			Throw ex
		End Try

		Return bRetVal
	End Function

	Public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim bRetVal As Boolean = False

		Dim sSQL As String

		' In VB, "" equals Nothing and 0 equals Nothing, so an empty string or a zero number is
		' inserted as Null. IIf evaluates both branches, so Quote and FormatDate run even when
		' Null is chosen.
		Try
			' Writes every field, not just those in m_UpdateHash.
			sSQL = "INSERT INTO [Database Users] " & _
				"(EmployeeID, Initials, FirstName, LastName, UserName, UserLevel, DefaultFormID, DateEntered, Flags, Active, SSAID, HighContrast, Title, Dept, Office, Designation, Email, OfficePhone, GrantID, ScreenReaderUser) " & _
				"VALUES (" & _
												IIf(m_sEmployeeID <> Nothing, CDataClientBase.Quote(m_sEmployeeID), "Null") & ", " & _
												IIf(m_sInitials <> Nothing, CDataClientBase.Quote(m_sInitials), "Null") & ", " & _
												IIf(m_sFirstName <> Nothing, CDataClientBase.Quote(StringFormatting.FormatString(m_sFirstName)), "Null") & ", " & _
												IIf(m_sLastName <> Nothing, CDataClientBase.Quote(StringFormatting.FormatString(m_sLastName)), "Null") & ", " & _
												IIf(m_sUserName <> Nothing, CDataClientBase.Quote(m_sUserName), "Null") & ", " & _
												IIf(m_iUserLevel <> Nothing, m_iUserLevel, "Null") & ", " & _
												IIf(m_iDefaultFormID <> Nothing, m_iDefaultFormID, "Null") & ", " & _
												IIf(m_dtDateEntered <> Nothing, m_oDataClient.FormatDate(m_dtDateEntered), "Null") & ", " & _
												IIf(m_iFlags <> Nothing, m_iFlags, "Null") & ", " & _
												IIf(m_bActive <> Nothing OrElse m_bActiveSet, m_bActive, 1) & ", " & _
												IIf(m_sSSAID <> Nothing, CDataClientBase.Quote(m_sSSAID), "Null") & ", " & _
												IIf(m_bHighContrast <> Nothing, m_bHighContrast, 0) & ", " & _
												IIf(m_sTitle <> Nothing, CDataClientBase.Quote(m_sTitle), "Null") & ", " & _
												IIf(m_sDept <> Nothing, CDataClientBase.Quote(m_sDept), "Null") & ", " & _
												IIf(m_sOffice <> Nothing, CDataClientBase.Quote(m_sOffice), "Null") & ", " & _
												IIf(m_sDesignation <> Nothing, CDataClientBase.Quote(m_sDesignation), "Null") & ", " & _
												IIf(m_sEmail <> Nothing, CDataClientBase.Quote(m_sEmail), "Null") & ", " & _
												IIf(m_sOfficePhone <> Nothing, CDataClientBase.Quote(m_sOfficePhone), "Null") & ", " & _
												IIf(m_iGrantID <> Nothing, m_iGrantID, "Null") & ", " & _
												m_bScreenReaderUser & ")"
			' The new row's ID is read back with the insert.
			m_iUserID = m_oDataClient.ExecuteInsert(sSQL)

			' The object takes what the insert stored (Active 1 when never set, the names formatted),
			' so the baseline below matches the row.
			If Not m_bActiveSet Then Active = True
			FirstName = StringFormatting.FormatString(FirstName)
			LastName = StringFormatting.FormatString(LastName)
			' The setter calls above may have queued entries; clearing them marks the inserted row
			' as saved.
			m_UpdateHash.Clear()
			' New baseline so that a later Update's concurrency check compares against the
			' inserted row.
			m_OriginalHashCode = Me.ToString.GetHashCode
			m_bIsNew = False

			bRetVal = True
		Catch ex As Exception

			Throw ex
		End Try

		Return bRetVal
	End Function

End Class
