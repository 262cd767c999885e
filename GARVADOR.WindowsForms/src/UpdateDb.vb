Imports System.IO
Imports fenvibex.DataTools
Imports GARVADOR.Core
Imports System.ComponentModel
''' <summary>
''' Shared upgrade steps that can run on every open: each one checks for the table, column or row
''' first, or filters on old values, so a second run changes nothing.
''' </summary>
Public NotInheritable Class UpdateDb
    'Replaced versions of the various database upgrade routines from cPro's
    'frmMain and ended up not using most due to a lack of a full update in the
    'db which would have been a problem with the full application. All that
    'Legacy code was dumped from cPro with this replacement. Aside from that
    'some things have changed a little.

    Private Shared m_dtSchema As DataTable = Nothing
    ''' <summary>
    ''' Setting the cache to Nothing makes the next step reload it with GetSchema.
    ''' </summary>
    Friend Shared Sub ResetSavedSchema()
        'Should consider not setting this to null, create a method in cDataClient
        'called ReloadSchema, it is a function and returns a DataTable of the new
        'schema - but would also reload the saved one in cDataClient and return 
        'the dataTable.
        'The way it is now, all access to the schema, knows that the cDataClient
        'has the master copy, thus only comes here when it needs to. This method
        'resets the client's to nothing, but I'm not sure if I like that.
        'Doesn't really have a need right now to reset the local one - it isn't
        'editable. Maybe in a bit I'll decide to comment or remove this threat 
        'or to simply change this so that it just gets the correct schema instead
        'of just setting this to nothing. Actually, that is fine, I prefer that
        'way, but not this method.
        m_dtSchema = Nothing
    End Sub
    Public Shared Sub AddFundingCodeTable(ByRef oApp As cApp)
        If m_dtSchema Is Nothing Then m_dtSchema = oApp.DataClient.GetSchema()
        Dim bFound As Boolean = False
        ' The loop does not stop at the first match; bFound only goes from False to True.
        For Each dr As DataRow In m_dtSchema.Rows
            If dr("Table_Name") = "Funding Codes" Then
                bFound = True
            End If
        Next
        If Not bFound Then
            Dim sSql As String = _
                "CREATE TABLE [Funding Codes] " & _
                "([FundingID] NUMBER, " & _
                "[FundCat] TEXT(20))"
            oApp.DataClient.ExecuteNonQuery(sSql)
            ' New table makes the cached schema stale.
            ResetSavedSchema()
        End If
    End Sub
    
    Public Shared Sub AddAccessCategories(ByRef oApp As cApp)
        'Entire routine could be easily refactored
        'Slightly changed from cPro - Changed Null to 0, because Null
        'Can mess with linking in some instances - better to use zero
        'Also changed check to see if the table alreadt exists
        'Switched to check to see if the columns exist, much better method
        'And not perfect, but a lot rasier than checking biz rules.
        Dim bNoAccessCategories As Boolean = True
        Dim bNocolumns As Boolean = False
        If m_dtSchema Is Nothing Then m_dtSchema = oApp.DataClient.GetSchema()
        For Each dr As DataRow In m_dtSchema.Rows
            If (dr("Table_Name") = "Access Categories") Then
                bNoAccessCategories = False
            ElseIf dr("Table_Name") = "People-Services-Referrals Junction" Then
                ' This column check only runs when the junction table is in the schema; if that
                ' table is missing, bNocolumns stays False and no ALTER is issued.
                bNocolumns = (oApp.DataClient.GetSchema("Columns", New String() {Nothing, Nothing, "People-Services-Referrals Junction", Nothing}).Select("Column_Name = 'AccessCode'").Length = 0)
            End If
        Next

        If bNoAccessCategories Then
            Dim sSql As String = _
            "CREATE TABLE [Access Categories] " & _
            "([AccessCode] Integer Not Null, [Description] Text(50), " & _
            "CONSTRAINT pkAccessCategories PRIMARY KEY (AccessCode))"
            oApp.DataClient.ExecuteNonQuery(sSql)
            ' One row per value of AccessCodes; names that need spaces are set by hand, all others
            ' use the enum member name.
            For Each EnumValue As Integer In [Enum].GetValues(GetType(GARVADOR.Core.Constants.AccessCodes))
                Dim sDescription As String = ""
                'Could maybe put descriptions in a resource file or database table
                'I'm just going to hard code them
                'Get the enum name from the list of names
                Select Case EnumValue
                    Case GARVADOR.Core.Constants.AccessCodes.AssistiveTechnology
                        sDescription = "Assistive Technology"
                    Case GARVADOR.Core.Constants.AccessCodes.HealthCareServices
                        sDescription = "Health Care Services"
                    Case GARVADOR.Core.Constants.AccessCodes.Transportation
                        sDescription = "Transportation"
                    Case Else
                        sDescription = [Enum].GetName(GetType(GARVADOR.Core.Constants.AccessCodes), EnumValue)
                        'sDescription could actually be brought in from a use resources
                        'db or possibly from a localized resources one.
                End Select
                'manually setting any descriptions with spaces.

                'Insert The Record
                If sDescription.Length > 0 Then
                    ' Format "#0" writes at least one digit, so value 0 becomes "0", not an empty
                    ' string; the description goes through Quote before it enters the SQL.
                    Dim sInsert As String = String.Format("insert into [Access Categories] (AccessCode, [Description]) Values ({0:#0}, {1})", EnumValue, CDataClientBase.Quote(sDescription))
                    oApp.DataClient.ExecuteNonQuery(sInsert)
                End If
            Next
        End If
        If bNocolumns Then
            Dim sSql As String = "ALTER TABLE [People-Services-Referrals Junction] ADD COLUMN AccessCode Integer;"
            oApp.DataClient.ExecuteNonQuery(sSql)
        End If

        ' Reset only when a table or column was added, so an unchanged database keeps the cached
        ' schema.
        If bNoAccessCategories OrElse bNocolumns Then ResetSavedSchema()
    End Sub
    ''' <summary>
    ''' Same pattern as AddAccessCategories: one row per value of Gender, named by the enum member.
    ''' </summary>
    Public Shared Sub AddGenderTable(ByRef oApp As cApp)
        Dim bFound As Boolean = False
        If m_dtSchema Is Nothing Then m_dtSchema = oApp.DataClient.GetSchema()
        For Each dr As DataRow In m_dtSchema.Rows
            If dr("Table_Name") = "Gender Codes" Then
                bFound = True
            End If
        Next
        If Not bFound Then
            Dim sSql As String = _
            "CREATE TABLE [Gender Codes] " & _
            "([GenderID] Integer Not Null, [Description] Text(50), " & _
            "CONSTRAINT pkGenderCodes PRIMARY KEY (GenderID))"
            oApp.DataClient.ExecuteNonQuery(sSql)
            For Each EnumValue As Integer In [Enum].GetValues(GetType(GARVADOR.Core.Constants.Gender))
                Dim oCommand As IDbCommand = oApp.DataClient.NewCommand(Nothing)
                Dim oGenderID As IDbDataParameter = oApp.DataClient.NewParameter("@GenderID", DbType.Int32, 0, "GenderID")
                Dim oDescription As IDbDataParameter = oApp.DataClient.NewParameter("@Description", DbType.String, 50, "Description")
                oCommand.CommandText = "insert into [Gender Codes] (GenderID, [Description]) Values (@GenderID, @Description)"
                oGenderID.Value = EnumValue
                oDescription.Value = [Enum].GetName(GetType(GARVADOR.Core.Constants.Gender), EnumValue)
                oCommand.Parameters.Add(oGenderID)
                oCommand.Parameters.Add(oDescription)
                oApp.DataClient.ExecuteNonQuery(oCommand)
            Next
            ResetSavedSchema()
        End If
    End Sub
    Public Shared Sub AddFloridaVRTables(ByRef oApp As cApp)
        Dim NoGrantCodeTable As Boolean = True
        Dim NoFloridaHours As Boolean = True
        If m_dtSchema Is Nothing Then m_dtSchema = oApp.DataClient.GetSchema()
        For Each dr As DataRow In m_dtSchema.Rows
            ' Tables not named here are ignored; each flag only goes from True to False.
            Select Case dr("Table_Name")
                Case "Staff-Grant Codes Junction"
                    NoGrantCodeTable = False
                Case "Florida Hours Allocation"
                    NoFloridaHours = False
                Case Else
            End Select
        Next
        If NoGrantCodeTable Then
            Dim sSql As String = "CREATE TABLE [Staff-Grant Codes Junction] " & _
            "([GrantID] Integer Not Null, [UserID] Integer Not Null, " & _
            "CONSTRAINT pkStaffGrantCodes PRIMARY KEY (GrantID, UserID))"
            oApp.DataClient.ExecuteNonQuery(sSql)
        End If
        If NoFloridaHours Then
            Dim sSql As String = "CREATE TABLE [Florida Hours Allocation] " & _
            "([UserID] Integer Not Null, [SSA] Number, [PartB] Number, [GenRev] Number, [Other] Number, " & _
            "CONSTRAINT pkHoursAllocation PRIMARY KEY (UserID))"
            oApp.DataClient.ExecuteNonQuery(sSql)
        End If

        If NoGrantCodeTable OrElse NoFloridaHours Then ResetSavedSchema()
    End Sub
    Public Shared Sub AddMichiganActivityCode(ByRef oApp As cApp)
        ' Michigan only; other states never get activity 6.
        If oApp.State = GARVADOR.Core.Constants.States.Michigan Then
            Dim sSQL As String = "Select ActivityID from [Community Activity Codes] where ActivityID = 6"
            ' ExecuteScalar gives Nothing when no row matches, so the insert runs only when code 6
            ' is absent.
            If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
                sSQL = "Insert Into [Community Activity Codes] (ActivityID,Activity) values (6,'Other')"
                oApp.DataClient.ExecuteNonQuery(sSQL)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Inserts history code 400 only when absent, so reruns add no duplicate.
    ''' </summary>
    Public Shared Sub AddPersonBecomesConsumerHistoryCodeID(ByRef oApp As cApp)
        'This only works for the Washington State display right now.
        Dim sSQL As String = "Select HistoryCodeID from [History Codes] where HistoryCodeID = 400"
        If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            sSQL = "Insert Into [History Codes] (HistoryCodeID,Description,Type) values (400,'Person Becomes Consumer','704 Code')"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for code 401.
    ''' </summary>
    Public Shared Sub AddAppointmentConsumerHistoryCodeID(ByRef oApp As cApp)
        'This only works for the Washington State display right now.
        Dim sSQL As String = "Select HistoryCodeID from [History Codes] where HistoryCodeID = 401"
        If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            sSQL = "Insert Into [History Codes] (HistoryCodeID,Description,Type) values (401,'Appointment/Reminder','704 Code')"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
    End Sub

    Public Shared Sub UpdateGrantCodesToActive(ByRef oApp As cApp)
        ' Active = -1 is the stored True value; this counts codes already active.
        Dim sSQL As String = "Select count(GrantID) from [Grant Codes] where Active = -1"
        Dim o As Object = oApp.DataClient.ExecuteScalar(sSQL)
        ' Marks every grant code active, but only while none is active yet, so a later run leaves
        ' deliberate deactivations alone as long as one code stays active.
        If IsNothing(o) OrElse o = 0 Then
            sSQL = "Update [Grant Codes] Set Active = -1"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
    End Sub
    Public Shared Sub UpdateDBUserDefaultIDs(ByRef oApp As cApp)
        ' Each statement only hits rows still holding the old value, and the new values 1 to 7
        ' never match an old one, so order and reruns do not matter.
        Dim sSQL As String = "Update [Database Users] Set DefaultFormID = 1 where DefaultFormID = -2147483632"
        oApp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Update [Database Users] Set DefaultFormID = 2 where DefaultFormID = -2147483623"
        oApp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Update [Database Users] Set DefaultFormID = 3 where DefaultFormID = -2147483608"
        oApp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Update [Database Users] Set DefaultFormID = 4 where DefaultFormID = -2147483591"
        oApp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Update [Database Users] Set DefaultFormID = 5 where DefaultFormID = -2147483585"
        oApp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Update [Database Users] Set DefaultFormID = 6 where DefaultFormID = -2147483571"
        oApp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Update [Database Users] Set DefaultFormID = 7 where DefaultFormID = -2147483556"
        oApp.DataClient.ExecuteNonQuery(sSQL)
    End Sub
    ''' <summary>
    ''' Same pattern for ethnic code 7.
    ''' </summary>
    Public Shared Sub AddTwoOrMoreEthnicCodeID(ByRef oApp As cApp)
        'This only works for the Washington State display right now.
        Dim sSQL As String = "Select EthnicGroupID from [Ethnic Codes] where EthnicGroupID = 7"
        If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            sSQL = "Insert Into [Ethnic Codes] (EthnicGroupID,Description) values (7,'Two or More Races')"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for BFS service 21.
    ''' </summary>
    Public Shared Sub AddBFSServiceID(ByRef oApp As cApp)
        'This only applies to Washington right now.
        Dim sSQL As String = "Select BFSServiceID from [BFS Services] where BFSServiceID = 21"
        If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            sSQL = "Insert Into [BFS Services] (BFSServiceID,Description,ISServiceCodeID) values (21,'Assistive Technology',2)"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
    End Sub
    Public Shared Sub UpdatePeopleVoterField(ByRef oApp As cApp)
        Dim sSQL As String = "Select count(PersonID) from People where Voter = -1"
        Dim o As Object = oApp.DataClient.ExecuteScalar(sSQL)
        ' Runs only while no person is marked as a voter, so the copy from history happens once.
        If IsNothing(o) OrElse o = 0 Then
            ' Treats history code 100 as a vote record only when its description mentions voting;
            ' otherwise Voter is left unset.
            sSQL = "Select HistoryCodeID from [History Codes] Where HistoryCodeID = 100 and Description like '%vote%'"
            o = oApp.DataClient.ExecuteScalar(sSQL)
            If Not IsNothing(o) AndAlso o = 100 Then
                ' Distinct gives one row per person, so each person gets one update even with
                ' several vote entries.
                sSQL = "Select distinct PersonID from [Consumer History] where historycodeid = 100"
                Dim ds As New DataSet
                oApp.DataClient.DataAdapter(sSQL).Fill(ds)
                For Each dr As DataRow In ds.Tables(0).Rows
                    sSQL = "Update [People] Set Voter = -1 where PersonID =" & dr("PersonID")
                    oApp.DataClient.ExecuteNonQuery(sSQL)
                Next
                ds.Dispose()
                ds = Nothing
            End If
        End If
    End Sub
    Public Shared Sub FixCounties(ByRef oApp As cApp)
        Dim sSQL As String = ""
        'I think that it was just Washington State that got duplicate counties in the db
        sSQL = "Select County from Counties where CountyID = 4110"
        If Not IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            UpdateCounty(oApp, 4110, 2832)
            UpdateCounty(oApp, 4126, 1381)
            UpdateCounty(oApp, 4128, 1382)
            ' Here the arguments are the other way round: 1336 is the county removed and merged
            ' into 4127.
            UpdateCounty(oApp, 1336, 4127)
            UpdateCounty(oApp, 4132, 2193)
            UpdateCounty(oApp, 4133, 2194)
            UpdateCounty(oApp, 4131, 1830)
            UpdateCounty(oApp, 4143, 2042)
            UpdateCounty(oApp, 4144, 2046)
            UpdateCounty(oApp, 4145, 2043)
            UpdateCounty(oApp, 4146, 2050)
            UpdateCounty(oApp, 4147, 2048)
            UpdateCounty(oApp, 4148, 2049)
            UpdateCounty(oApp, 4149, 2045)
            UpdateCounty(oApp, 4113, 2096)
            UpdateCounty(oApp, 4114, 2093)
            UpdateCounty(oApp, 4115, 2094)
            UpdateCounty(oApp, 4129, 1093)
            UpdateCounty(oApp, 4150, 1169)
            UpdateCounty(oApp, 4134, 1672)
            UpdateCounty(oApp, 4135, 1741)
            UpdateCounty(oApp, 4130, 2387)
            UpdateCounty(oApp, 4136, 2356)
            UpdateCounty(oApp, 4137, 2357)
            UpdateCounty(oApp, 4138, 2353)
            UpdateCounty(oApp, 4139, 2355)
            UpdateCounty(oApp, 4140, 2358)
            UpdateCounty(oApp, 4141, 2287)
            UpdateCounty(oApp, 4142, 2354)
            UpdateCounty(oApp, 4154, 1031)
            UpdateCounty(oApp, 4155, 1034)
        End If
    End Sub
    ''' <summary>
    ''' Moves every People and Zip Codes row from the wrong county to the right one, then deletes
    ''' the wrong county.
    ''' </summary>
    Private Shared Sub UpdateCounty(ByRef oapp As cApp, ByVal _WrongCounty As Integer, ByVal _CorrectCounty As Integer)
        Dim sSQL As String = "Update People Set CountyId = " & _CorrectCounty & " where CountyID =" & _WrongCounty
        'Possibly should confirm this was successful, but is it really necessary?
        'how would the user will accomplish, besides trying to resolve the error.
        'the fix with this bug update is that the error might not happen again
        'that's good enough to call the update successful. Especially, when you 
        'think about what is going to happen when you update the wrong info, would
        'it be possible that the link is successful to the mutiple records and still
        'fails. More likely the error was caused by pointing something towards the
        'county with the duplicate name. Past the above, Maybe we actually should
        'just check to make sure the lower record id matches the county with the highest
        'reference count and if that does not happen check again for what ID has 
        'the greater reference count. If not, then just let it move on as being 
        'successful.
        oapp.DataClient.ExecuteNonQuery(sSQL)
        ' Both tables must be repointed before the delete below, or they would keep a CountyID
        ' that no longer exists in Counties.
        sSQL = "Update [Zip Codes] set CountyId = " & _CorrectCounty & " where CountyID =" & _WrongCounty
        oapp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Delete from Counties where CountyID = " & _WrongCounty
        oapp.DataClient.ExecuteNonQuery(sSQL)
    End Sub
    Public Shared Sub FixCTSpelling(ByRef oApp As cApp)
        Dim sSQL As String = "Select StateName from States where StateID = 7"
        Dim o As Object = oApp.DataClient.ExecuteScalar(sSQL)
        ' Only the exact misspelling is rewritten; any other name stored for StateID 7 is kept.
        If Not IsNothing(o) AndAlso (o.ToString() = "Conneticutt") Then
            sSQL = "Update States Set StateName = 'Connecticut' where StateID =7"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If 
    End Sub
    Public Shared Sub FixBFSSetting(ByRef oApp As cApp)
        ' Removes setting 5 on every run; the delete matches nothing once the row is gone.
        Dim sSQL As String = "Delete from [BFS Residence Setting] where SettingID =5"
        oApp.DataClient.ExecuteNonQuery(sSQL)
        sSQL = "Select SettingID from [BFS Residence Setting] where SettingID = 6"
        ' Each code below is inserted only when its ID is absent, so existing rows and their
        ' Active flags are kept.
        If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            sSQL = "Insert into [BFS Residence Setting] (SettingID,Description,Active) Values(6,'Homeless',1)"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
        sSQL = "Select ReferralID from [BFS Referral Source] where ReferralID = 12"
        If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            sSQL = "Insert into [BFS Referral Source] (ReferralID,Description,Active) Values(12,'Assisted Living',1)"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
        sSQL = "Select ReferralID from [BFS Referral Source] where ReferralID = 13"
        If IsNothing(oApp.DataClient.ExecuteScalar(sSQL)) Then
            sSQL = "Insert into [BFS Referral Source] (ReferralID,Description,Active) Values(13,'Nursing Home',1)"
            oApp.DataClient.ExecuteNonQuery(sSQL)
        End If
    End Sub
    Public Shared Sub AddBFSDisabilityTable(ByRef oApp As cApp)
        If m_dtSchema Is Nothing Then m_dtSchema = oApp.DataClient.GetSchema()
        Dim bFound As Boolean = False
        For Each dr As DataRow In m_dtSchema.Rows
            If dr("Table_Name") = "BFS Disability Codes" Then
                bFound = True
            End If
        Next
        If Not bFound Then
            Dim sSql As String = _
                "CREATE TABLE [BFS Disability Codes] " & _
                "([BFSDisabilityID] NUMBER, " & _
                "[Description] TEXT(25)," & _
                "[Active] Bit," &
                "[SiteID] NUMBER)"
            oApp.DataClient.ExecuteNonQuery(sSql)
            ' The seed rows leave SiteID empty.
            sSql = "Insert into [BFS Disability Codes] (BFSDisabilityID,Description,Active) Values(1,'Legally Blind',1)"
            oApp.DataClient.ExecuteNonQuery(sSql)
            sSql = "Insert into [BFS Disability Codes] (BFSDisabilityID,Description,Active) Values(2,'Severe Visual Impairment',1)"
            oApp.DataClient.ExecuteNonQuery(sSql)
            sSql = "Insert into [BFS Disability Codes] (BFSDisabilityID,Description,Active) Values(3,'Totally Blind',1)"
            oApp.DataClient.ExecuteNonQuery(sSql)
        End If
        Dim bNocolumns As Boolean = False
        ' Checked on every run, whether or not the codes table was just created, against a fresh
        ' column list of Disability Codes.
        bNocolumns = (oApp.DataClient.GetSchema("Columns", New String() {Nothing, Nothing, "Disability Codes", Nothing}).Select("Column_Name = 'BFSDisabilityID'").Length = 0)
        If bNocolumns Then
            Dim sSql As String = "ALTER TABLE [Disability Codes] ADD COLUMN BFSDisabilityID Integer;"
            oApp.DataClient.ExecuteNonQuery(sSql)
        End If
        ' Reset when either the table or the column was added.
        If Not bFound OrElse bNocolumns Then ResetSavedSchema()
    End Sub
    Public Shared Sub AddCarriedOverTable(ByRef oApp As cApp)
        If m_dtSchema Is Nothing Then m_dtSchema = oApp.DataClient.GetSchema()
        Dim bFound As Boolean = False
        For Each dr As DataRow In m_dtSchema.Rows
            If dr("Table_Name") = "Carried Over Stats" Then
                bFound = True
            End If
        Next
        ' Table is created empty; no stats rows are seeded.
        If Not bFound Then
            Dim sSql As String = _
                "CREATE TABLE [Carried Over Stats] " & _
                "([CSID] Integer Not Null, [ReportID] NUMBER, " & _
                "[CarriedOver] Number, [CarriedOverServed] Number, [ReportEndDate] Date, [SiteID] Number, " & _
                "CONSTRAINT pkCOS PRIMARY KEY (CSID))"
            oApp.DataClient.ExecuteNonQuery(sSql)

            ResetSavedSchema()
        End If
    End Sub
End Class
