' Checks the lookup tables that reports depend on against reference lists built in code, and
' offers to rewrite them when they differ. The check runs in order: state and privilege gates,
' then grant-code and history-code upkeep that always runs, then one table check at a time until
' the first difference is found. The shared ValueChanged flag carries that result forward. If
' nothing differs, the state-specific check may run and the function returns True. Otherwise the
' user is asked to confirm, and each table is reset from the same arrays.
Imports System.Configuration
Imports System.ComponentModel
Imports GARVADOR.Core
Imports GARVADOR.Core.SystemEnvironment
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Windows.Forms.ListBox

Partial Public Class frmMain
    Inherits GARVADOR.WindowsForms.GARVADORForm

#Region "Menu Functions"
    '*******************************************************************
    '*******************************************************
    '
    '   Verifies the report/system configuration is correct
    '
    '*******************************************************************


    Function CheckReportConfig() As Boolean
        ' The function returns False unless it reaches one of the two True assignments. Those are
        ' the clean-check exit and the end of a confirmed correction.
        CheckReportConfig = False

        Dim State As Integer
        ' This flag is set by the first detected difference. Every later check is skipped once it
        ' is True, and it decides between the success message and the correction prompt.
        Dim ValueChanged As Boolean = False

        ' Each array's upper bound is its last ID, so DOLDisabilities(6) holds seven entries for
        ' IDs 0 to 6. An entry's index is the database ID it is compared against and later written
        ' under.
        Dim DOLDisabilities(6) As String
        Dim Achievements(17) As String
        Dim HistoryCodes(20) As String
        Dim ContactCodes(20) As String
        Dim EthnicCodes(7) As String
        Dim ISServiceCodes(23) As String
        Dim CommunityServiceCodes(8) As String
        Dim CommunityGoalCodes(10) As String

        ' Value is reused as every loop counter and, in the grant step, to hold the highest
        ' GrantID read.
        Dim Value As Integer
        Dim SQL As String
        Dim UpdateGrantCodeRecord As Boolean
        Dim reader As IDataReader
        Dim Result As Object

        ' State is read once for the first Select Case. Later branches read GarvadorApp.State
        ' directly.
        State = GarvadorApp.State

        '-------------------------------------
        '
        '   Make sure we have a state selected
        '
        '-------------------------------------
        Select Case State
            ' Both -1 and 0 mean no state has been chosen, so the function leaves before any
            ' database work and returns False.
            Case -1, 0 ' No state selected
                MessageBox.Show("You must select a state on the Site Profile Form before running this function", "ZenviNix Message", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            ' Michigan exits here with False, ahead of the privilege check and all table work.
            Case Constants.States.Michigan
                MessageBox.Show("Configuration checking not yet available for the State of Michigan", "ZenviNix Message", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            Case Else
        End Select

        '-----------------------------------------------------
        '
        '   Correct any misconfigured data
        '   Multiple disability codes are spelled differently
        '   in the code than what the user sees on the screens
        '   Most report generation is integer based rather
        '   than the string description.  That gives us more
        '   flexibility in how the data are presented to
        '   the user.
        '
        '   So the string variables can cause console
        '   to warn the developer the string spelling needs
        '   to be the same regardless.
        '
        '   ****In order to maintain that relation the
        '   loops below must be prior to any return/exit
        '   function contained in code, corrective or administrative.
        '
        '------------------------------------------------------

        DOLDisabilities(0) = "Other"
        DOLDisabilities(1) = "Cognitive"
        DOLDisabilities(2) = "Mental/Emotional"
        DOLDisabilities(3) = "Physical"
        DOLDisabilities(4) = "Hearing"
        DOLDisabilities(5) = "Vision"
        DOLDisabilities(6) = "Multiple disability"

        Achievements(0) = "Other"
        Achievements(1) = "Self-Advocacy / Self-Empowerment"
        Achievements(2) = "Communication"
        Achievements(3) = "Mobility"
        Achievements(4) = "Community Services"
        Achievements(5) = "Educational"
        Achievements(6) = "Vocational"
        Achievements(7) = "Self-Care"
        Achievements(8) = "Information Access / Technology"
        Achievements(9) = "Personal Resource Management"
        Achievements(10) = "Relocation to Community-Based Living"
        Achievements(11) = "Transportation"
        Achievements(12) = "Health Care Services"
        Achievements(13) = "Assistive Technology"
        Achievements(14) = "Community-Based Living"
        Achievements(15) = "Community / Social Participation"
        Achievements(16) = "Diversion"
        Achievements(17) = "Youth"

        ' Index 0 is never assigned and no loop reads it. The blanks at 15 to 19 make the check
        ' and update loops skip those IDs, so only IDs 1 to 14 and 20 are kept in line.
        HistoryCodes(1) = "Initial Entry"
        HistoryCodes(2) = "Information Request"
        HistoryCodes(3) = "Consumer Profile Change"
        HistoryCodes(4) = "Correspondence Sent"
        HistoryCodes(5) = "General Case Note"
        HistoryCodes(6) = "Consumer Becomes Inactive"
        HistoryCodes(7) = "Consumer Re-activates"
        HistoryCodes(8) = "Relocation to Community-Based Living"
        HistoryCodes(9) = "Prevented Relocation to Institution"
        HistoryCodes(10) = "ILP Developed"
        HistoryCodes(11) = "ILP Declined"
        HistoryCodes(12) = "Job Development Entry"
        HistoryCodes(13) = "Eligibility Established"
        HistoryCodes(14) = "Informed of Grievance/CAP procedures"
        For Value = 15 To 19
            HistoryCodes(Value) = ""
        Next
        HistoryCodes(20) = "SSA Specialist ID Change"

        EthnicCodes(0) = "Other / Unknown"
        EthnicCodes(1) = "Asian"
        EthnicCodes(2) = "Black / African-American"
        EthnicCodes(3) = "White / Caucasian"
        EthnicCodes(4) = "Hispanic / Latino"
        EthnicCodes(5) = "American Indian / Alaska Native"
        EthnicCodes(6) = "Native Hawaiian / Pacific Islander"
        EthnicCodes(7) = "Two or More Races"

        ' Entries 0 to 11 are blanked so the checks can skip unused IDs by testing for "". Entries
        ' 12 to 15 are never read, because the loops jump from 11 to 16.
        For Value = 0 To 11
            ContactCodes(Value) = ""
        Next
        ' Only California gets entries at IDs 0, 8 and 11. Everywhere else ID 0 stays blank and is
        ' neither checked nor written.
        If GarvadorApp.State = Constants.States.California Then
            ContactCodes(0) = "AT Consumer"
            ContactCodes(8) = "Staff Member"
            ContactCodes(11) = "Other Staff"
        Else
            ContactCodes(0) = ""
        End If
        ContactCodes(1) = "Consumer"
        ContactCodes(7) = "Inactive Consumer"
        ContactCodes(10) = "Information & Referral"
        ContactCodes(16) = "Service Provider"
        ContactCodes(17) = "Educator"
        ContactCodes(18) = "Employer"
        ContactCodes(19) = "Vendor"
        ContactCodes(20) = "SILC"

        '---------------------------------
        '
        '     IS by Service Codes
        '
        '----------------------------------
        ISServiceCodes(1) = "Advocacy / Legal"
        ISServiceCodes(2) = "Assistive Devices"
        ISServiceCodes(3) = "Children"
        ISServiceCodes(4) = "Communication"
        ISServiceCodes(5) = "Counseling And Related"
        ISServiceCodes(6) = "Family"
        ISServiceCodes(7) = "Housing, Home Modifications, and Shelter"
        ISServiceCodes(8) = "Information And Referral"
        ISServiceCodes(9) = "IL Skills Training and Life Skills Training"
        ISServiceCodes(10) = "Mental Restoration"
        ISServiceCodes(11) = "Mobility Training"
        ISServiceCodes(12) = "Peer Counseling (incl. Cross-disability Peer Counseling)"
        ISServiceCodes(13) = "Personal Assistance Services"
        ISServiceCodes(14) = "Physical Rehabilitation"
        ISServiceCodes(15) = "Preventative Services"
        ISServiceCodes(16) = "Prostheses And Other"
        ISServiceCodes(17) = "Recreational"
        ISServiceCodes(18) = "Rehabilitation Technology"
        ISServiceCodes(19) = "Therapeutic Treatment"
        ISServiceCodes(20) = "Transportation"
        ISServiceCodes(21) = "Youth"
        ISServiceCodes(22) = "Vocational"
        ISServiceCodes(23) = "Other"

        CommunityServiceCodes(1) = "Technical Assistance"
        CommunityServiceCodes(2) = "Community and Systems Advocacy"
        CommunityServiceCodes(3) = "Outreach"
        CommunityServiceCodes(4) = "Publications"
        CommunityServiceCodes(5) = "Community Education / Integration Service"
        CommunityServiceCodes(6) = "Maintaining Registries / Libraries / Databases"
        CommunityServiceCodes(7) = "Other Services"
        CommunityServiceCodes(8) = "Collaboration / Networking"

        CommunityGoalCodes(1) = "Collaboration"
        CommunityGoalCodes(2) = "Community Integration"
        CommunityGoalCodes(3) = "Educational"
        CommunityGoalCodes(4) = "Housing Opportunities"
        CommunityGoalCodes(5) = "Information Access / Technology"
        CommunityGoalCodes(6) = "Mobility / Transportation"
        CommunityGoalCodes(7) = "Other"
        CommunityGoalCodes(8) = "Personal Assistant Services"
        CommunityGoalCodes(9) = "Physical / Attitudinal Barrier Removal"
        CommunityGoalCodes(10) = "Vocational"

        '---------------------------------------------------
        '
        '   Start doing some administration of the data
        '   A little data control here never hurts.
        '
        '---------------------------------------------------
        If GarvadorApp.UserLevel < 10 Then
            MessageBox.Show(Me, "You must have administrator privileges to run this function", "Insufficient Privilege", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        '------------------------------------------------
        '
        '   Check for new grant codes that various states
        '   have requested. Should only have to run once
        '   again per state
        '
        '-------------------------------------------
        txtOutput.Text = "Checking Grant Codes..." & vbCrLf
        SQL = ""
        UpdateGrantCodeRecord = True
        ' Only grant IDs below 100 are scanned. Because the rows are sorted ascending, Value ends
        ' the loop holding the largest such ID.
        SQL = "SELECT [Grant Codes].* FROM [Grant Codes] WHERE ((([Grant Codes].GrantID) < 100)) ORDER BY [Grant Codes].GrantID;"
        reader = GarvadorApp.DataClient.ExecuteReader(SQL)
        Value = 0
        While reader.Read
            Value = reader("GrantID")
            ' A row counts as the SILC grant if either its name or its code is "SILC", and a NULL
            ' column is never compared. Every such row is rewritten with the full standard values.
            If (Not IsDBNull(reader("GrantName")) AndAlso (reader("GrantName") = "SILC")) OrElse
            (Not IsDBNull(reader("GrantCode")) AndAlso (reader("GrantCode") = "SILC")) Then
                SQL = "Update [Grant Codes] Set GrantName = 'SILC', GrantCode = 'SILC', DepartmentNumber = 'SILC - Required for 704 reporting' where GrantID=" & Value
                GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                ' Finding any SILC row cancels the insert below.
                UpdateGrantCodeRecord = False
            End If
        End While
        reader.Close()
        reader = Nothing
        ' The new row takes the next ID after the largest one scanned. For IDs 1, 2 and 5 it gets
        ' GrantID 6, and with no rows Value is still 0, so it gets 1. This step runs on every
        ' call, whatever the later checks find or the user answers.
        If UpdateGrantCodeRecord Then
            Value = Value + 1
            SQL = "Insert Into [Grant Codes] (GrantID,GrantName,GrantCode,DepartmentNumber) Values (" & Value & ",'SILC','SILC','SILC - Required for 704 reporting')"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        End If

        '--------------------------------------------------------------------
        '
        '   Check the Disablity Codes and correct corrupted data issues
        '
        '--------------------------------------------------------------------
        txtOutput.Text &= "Checking Disability Codes..." & vbCrLf
        ' A missing or NULL row ends the loop at once. A wrong description only sets the flag and
        ' the loop goes on, which leaves the result the same.
        For Value = 0 To 6
            SQL = "SELECT  [DOL Disability Codes].DisabilityName From [DOL Disability Codes] WHERE ((([DOL Disability Codes].DOLCodeID)=" & Value & "));"
            Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
            If IsNothing(Result) OrElse IsDBNull(Result) Then
                ValueChanged = True
                Exit For
            End If
            If CStr(Result) <> DOLDisabilities(Value) Then ValueChanged = True
        Next

        '------------------------------------------------------------------------
        '
        '   Check the achievement codes and correct corrupted data issues
        '
        '-------------------------------------------------------------------------
        If Not ValueChanged Then
            txtOutput.Text &= "Checking Achievement Codes..." & vbCrLf
            For Value = 0 To 17
                SQL = "SELECT [Achievement Codes].Achievement_Description From [Achievement Codes] WHERE ((([Achievement Codes].AchievementID)=" & Value & "));"
                Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                If IsNothing(Result) OrElse IsDBNull(Result) Then
                    ValueChanged = True
                    Exit For
                End If
                ' Unlike the other checks, this one also stops at the first wrong description.
                If CStr(Result) <> Achievements(Value) Then
                    ValueChanged = True
                    Exit For
                End If
            Next
        End If

        '-------------------------------------------------
        '
        '   Check the consumer history codes
        '   and correct corrupted data issues
        '
        '-------------------------------------------------
        If Not ValueChanged Then
            txtOutput.Text &= "Checking Consumer History Codes..." & vbCrLf
            For Value = 1 To 20
                ' Blank entries (15 to 19) are skipped, so those IDs can hold anything.
                If HistoryCodes(Value) <> "" Then
                    SQL = "SELECT [History Codes].Description From [History Codes] WHERE ((([History Codes].HistoryCodeID) = " & Value & "));"
                    Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                    If IsNothing(Result) OrElse IsDBNull(Result) Then
                        ValueChanged = True
                        Exit For
                    End If
                    If CStr(Result) <> HistoryCodes(Value) Then
                        ValueChanged = True
                    End If
                End If
            Next
        End If

        '------------------------------------------------------------
        '
        '   Verify no ContactID =0, correct if it is zero
        '
        '------------------------------------------------------------
        If GarvadorApp.State <> 5 And GarvadorApp.State <> 31 Then
            txtOutput.Text &= "Checking for ContactID of 0..." & vbCrLf
            SQL = "Select Count(ContactID) from People where ContactID = 0"
            Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
            ' A missing scalar is treated as a count of zero, so the comparison below does not act
            ' on Nothing.
            If IsNothing(Result) Then Result = 0
            If Result > 0 Then
                ' ID 10 is the "Information & Referral" entry in ContactCodes.
                SQL = "Update People set ContactID = 10 where ContactID = 0"
                GarvadorApp.DataClient.ExecuteNonQuery(SQL)
            End If
        End If

        '---------------------------------------------
        '
        '   Check the ethnic codes
        '   and correct corrupted data issues
        '
        '---------------------------------------------
        If Not ValueChanged Then
            txtOutput.Text &= "Checking Ethnic Codes..." & vbCrLf
            For Value = 0 To 7
                SQL = "SELECT [Ethnic Codes].Description From [Ethnic Codes] WHERE ((([Ethnic Codes].EthnicGroupID) = " & Value & "))"
                Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                If IsNothing(Result) OrElse IsDBNull(Result) Then
                    ValueChanged = True
                    Exit For
                End If
                If CStr(Result) <> EthnicCodes(Value) Then
                    ValueChanged = True
                End If
            Next
        End If

        '----------------------------------------------------------------
        '
        '   Check ISServiceCodes
        '   and correct corrupted data issues
        '
        '----------------------------------------------------------------
        If Not ValueChanged Then
            txtOutput.Text &= "Checking ISService Codes..." & vbCrLf
            For Value = 1 To 23
                SQL = "SELECT [ISService Codes].ISDescription From [ISService Codes] WHERE ((([ISService Codes].ISServiceCodeID)=" & Value & "))"
                Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                If IsNothing(Result) OrElse IsDBNull(Result) Then
                    ValueChanged = True
                    Exit For
                End If
                If CStr(Result) <> ISServiceCodes(Value) Then
                    ValueChanged = True

                End If
            Next
        End If


        '----------------------------------------------------------------
        '
        '   Check Community Service Codes
        '   and correct corrupted data issues
        '
        '----------------------------------------------------------------
        If Not ValueChanged Then
            txtOutput.Text &= "Checking Community Service Codes..." & vbCrLf
            For Value = 1 To 8
                SQL = "SELECT CommunityServices.CommunityDesc From CommunityServices WHERE (((CommunityServices.CommunityServiceID)=" & Value & "))"
                Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                If IsNothing(Result) OrElse IsDBNull(Result) Then
                    ValueChanged = True
                    Exit For
                End If
                ' Stored text is trimmed before the comparison. "Outreach " with a trailing space
                ' therefore matches "Outreach", while any other difference still counts.
                If CStr(Result).Trim <> CommunityServiceCodes(Value) Then
                    ValueChanged = True
                End If
            Next
        End If

        '----------------------------------------------------------------
        '
        '   Community Goal Codes
        '
        '----------------------------------------------------------------
        If Not ValueChanged AndAlso
        GarvadorApp.State <> Constants.States.NewYork Then ' This was reported as a duplicate problem on testing site
            ' New York is left out of this check only. The rewrite further down uses its own state
            ' test.
            txtOutput.Text &= "Checking Community Goal Codes..." & vbCrLf
            For Value = 1 To 10
                SQL = "SELECT [Community Goal Codes].Goal From [Community Goal Codes] WHERE ((([Community Goal Codes].GoalID)=" & Value & "))"
                Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                If IsNothing(Result) OrElse IsDBNull(Result) Then
                    ValueChanged = True
                    Exit For
                End If
                If CStr(Result) <> CommunityGoalCodes(Value) Then
                    ValueChanged = True
                End If
            Next
        End If

        '----------------------------------------------------------------
        '
        '   Check Contact Codes
        '   and correct corrupted data issues
        '
        '----------------------------------------------------------------
        If Not ValueChanged Then
            ' State 31 skips contact-code checking entirely, so its codes never set ValueChanged.
            Select Case GarvadorApp.State
                Case 31
                    ' Skip Contact Code Checks for Massachusetts

                Case Else       ' All other states
                    txtOutput.Text &= "Checking Contact Codes..." & vbCrLf
                    ' Contact IDs are checked in two ranges, 0 to 11 and 16 to 20, because 12 to
                    ' 15 have no reference text. Blank entries are skipped inside each range.
                    For Value = 0 To 11
                        If ContactCodes(Value) <> "" Then
                            SQL = "SELECT [Contact Codes].Description From [Contact Codes] WHERE ((([Contact Codes].ContactID)=" & Value & "))"
                            Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                            If IsNothing(Result) OrElse IsDBNull(Result) Then
                                ValueChanged = True
                                Exit For
                            End If
                            If CStr(Result) <> ContactCodes(Value) Then
                                ValueChanged = True
                            End If
                        End If
                    Next
                    For Value = 16 To 20
                        If ContactCodes(Value) <> "" Then
                            SQL = "SELECT [Contact Codes].Description From [Contact Codes] WHERE ((([Contact Codes].ContactID)=" & Value & "))"
                            Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                            If IsNothing(Result) OrElse IsDBNull(Result) Then
                                ValueChanged = True
                                Exit For
                            End If
                            If CStr(Result) <> ContactCodes(Value) Then
                                ValueChanged = True
                            End If
                        End If
                    Next
            End Select
        End If

        '-------------------------------------------------
        '
        '   Check the outcome scores
        '   and correct corrupted data issues
        '
        '------------------------------------------------------------
        If Not ValueChanged Then
            txtOutput.Text &= "Checking Outcome Scores..." & vbCrLf
            ' The outcome score with ID -1 must exist and read exactly "Dropped". The correction
            ' step creates or renames it and moves score-0 history onto it.
            SQL = "SELECT [Outcome Scores].OutcomeScore From [Outcome Scores] WHERE ((([Outcome Scores].OutcomeScoreID)=-1))"
            Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
            If IsNothing(Result) OrElse IsDBNull(Result) Then
                ValueChanged = True
            Else
                If CStr(Result) <> "Dropped" Then ValueChanged = True
            End If
        End If

        '---------------------------------------------------------
        '   Update CSRI History Codes to the 2.8 configuration
        '----------------------------------------------------------
        For Value = 101 To 105
            Dim CSRICode As String = ""
            Select Case Value
                Case 101 : CSRICode = "CIL Brochure and Information"
                Case 102 : CSRICode = "Client Assistance Program (CAP) brochure"
                Case 103 : CSRICode = "Individual Rights & Responsibilities"
                Case 104 : CSRICode = "Release of Information"
                Case 105 : CSRICode = "Satisfaction Assessment"
            End Select
            ' In case some one already added CIL codes
            SQL = "SELECT [History Codes].Description From [History Codes] WHERE ((([History Codes].HistoryCodeID)=" & Value & "));"
            Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
            ' A missing row, a NULL and an empty description all become "" and take the insert
            ' path. Only a non-empty description is compared.
            If IsNothing(Result) OrElse IsDBNull(Result) Then Result = ""
            If Result.ToString.Length > 0 Then
                ' For example, if ID 103 holds other text, it is renewed to "Individual Rights &
                ' Responsibilities" and its Type is set to 'ILP Checklist'. If it already matches,
                ' nothing is written.
                If Result.ToString <> CSRICode Then
                    SQL = "Update [History Codes] Set Description = '" & CSRICode & "', Type = 'ILP Checklist' Where HistoryCodeID =" & Value
                    GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                End If
            Else
                SQL = "Insert Into [History Codes] (HistoryCodeID,Description,Type) values (" & Value & ",'" & CSRICode & "','ILP Checklist')"
                GarvadorApp.DataClient.ExecuteNonQuery(SQL)
            End If
        Next

        ' Update the history codes that we generally use
        SQL = "Update [History Codes] Set Type = 'ILP Checklist' Where HistoryCodeID in (10,11,13,14,101,102,103,104,105) and (Type <> 'unused' or Type is Null)"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)

        '--------------------------------
        '   End of all checks
        '---------------------------------
        If Not ValueChanged Then
            ' The state-specific check runs only on this clean path, for states 5, 34 and 41. It
            ' never runs after a correction.
            If GarvadorApp.State = 5 Or
            GarvadorApp.State = 34 Or
            GarvadorApp.State = 41 Then       ' Illinois, Ohio & Wisconsin
                txtOutput.Text &= "Checking & Correcting State Specific Items..." & vbCrLf
                CheckStateReportConfig()
            End If

            txtOutput.Text &= "******************************" & vbCrLf
            txtOutput.Text &= "*   Finished Checking Data   *" & vbCrLf
            txtOutput.Text &= "******************************" & vbCrLf
            ' This is the clean-check success. The function returns True without prompting.
            CheckReportConfig = True
            MessageBox.Show(Me, "Data configuration is correct", "ZenviNix Config Check Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        ' Any answer other than Yes leaves the function with False. The grant, People and
        ' history-code changes made above stay in place.
        If MessageBox.Show(Me, "Your report configuration is incomplete." & vbCrLf &
        "Would you like to correct it now?",
        "ZenviNix Configuration Error", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.Yes Then
            txtOutput.Text &= "Report configuration not corrected." & vbCrLf
            Exit Function
        End If

        '----------------------------------------
        '
        '   Check DOL Disability Codes
        '
        '-------------------------------------------
        txtOutput.Text &= "Correcting Data..." & vbCrLf
        ' Each fully owned table is emptied and then refilled from its array. Rows with IDs
        ' outside the reference range disappear, and every listed ID is recreated.
        SQL = "Delete from [DOL Disability Codes]"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        For Value = 0 To 6
            SQL = "Insert into [DOL Disability Codes] (DolCodeID,DisabilityName) Values (" & Value & ",'" & DOLDisabilities(Value) & "')"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        Next

        '-------------------------------------------
        '
        '   Update Achievement codes
        '
        '-------------------------------------------
        SQL = "Delete from [Achievement Codes]"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        For Value = 0 To 17
            SQL = "Insert into [Achievement Codes] (AchievementID,Achievement_Description) Values (" & Value & ",'" & Achievements(Value) & "')"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        Next

        '--------------------------------------------
        '
        '   Update Ethnic Codes
        '
        '---------------------------------------------
        SQL = "Delete from [Ethnic Codes]"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        For Value = 0 To 7
            ' Ethnic codes are reinserted with Active set to 1, so every reference entry is active
            ' after a correction.
            SQL = "Insert into [Ethnic Codes] (EthnicGroupID, Description, Active) Values (" & Value & ",'" & EthnicCodes(Value) & "',1)"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        Next


        '--------------------------------------------------
        '
        '   Update Consumer History Codes
        '
        '--------------------------------------------------
        For Value = 1 To 20
            If HistoryCodes(Value) <> "" Then
                SQL = "SELECT [History Codes].Description From [History Codes] WHERE ((([History Codes].HistoryCodeID) = " & Value & "))"
                Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                ' Nothing means no row exists, so it is inserted. A NULL means the row exists with
                ' no description, so it is updated like any mismatch.
                If Not IsNothing(Result) Then
                    If IsDBNull(Result) OrElse CStr(Result) <> HistoryCodes(Value) Then
                        SQL = "Update [History Codes] Set Description = '" & HistoryCodes(Value) & "' Where HistoryCodeID=" & Value
                        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                    End If
                Else
                    SQL = "Insert Into [History Codes] (HistoryCodeID,Description) Values (" & Value & ",'" & HistoryCodes(Value) & "')"
                    GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                End If
            End If
        Next

        '---------------------------------------
        '   Update contact codes
        '----------------------------------------
        Select Case GarvadorApp.State
            ' State 31 keeps its own contact codes, and this block writes none.
            Case 31
                ' Do not update contact codes for Massachusetts
                ' they have there own unique codes
            Case Else           ' All other states
                ' This uses the same two ID ranges and skip-blank rule as the check above. Each
                ' row is updated if it differs and inserted if it is missing.
                For Value = 0 To 11
                    If ContactCodes(Value) <> "" Then
                        SQL = "SELECT [Contact Codes].Description From [Contact Codes] WHERE ((([Contact Codes].ContactID) = " & Value & "));"
                        Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                        If Not IsNothing(Result) Then
                            If IsDBNull(Result) OrElse CStr(Result) <> ContactCodes(Value) Then
                                SQL = "Update [Contact Codes] Set Description = '" & ContactCodes(Value) & "' Where [Contact Codes].ContactID =" & Value
                                GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                            End If
                        Else
                            SQL = "Insert Into [Contact Codes] (ContactID, Description) Values (" & Value & ",'" & ContactCodes(Value) & "')"
                            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                        End If
                    End If
                Next
                For Value = 16 To 20
                    If ContactCodes(Value) <> "" Then
                        SQL = "SELECT [Contact Codes].Description From [Contact Codes] WHERE ((([Contact Codes].ContactID) = " & Value & "));"
                        Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
                        If Not IsNothing(Result) Then
                            If IsDBNull(Result) OrElse CStr(Result) <> ContactCodes(Value) Then
                                SQL = "Update [Contact Codes] Set Description = '" & ContactCodes(Value) & "' Where [Contact Codes].ContactID =" & Value
                                GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                            End If
                        Else
                            SQL = "Insert Into [Contact Codes] (ContactID, Description) Values (" & Value & ",'" & ContactCodes(Value) & "')"
                            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
                        End If
                    End If
                Next
        End Select

        '-------------------------------------------------
        '   Update People ContactID if not for select States
        '-------------------------------------------------

        Select Case GarvadorApp.State
            ' States 5 and 31 keep contact code 0. All other states have that row deleted, to
            ' match the earlier People update that moved ContactID 0 to 10.
            Case 5  ' Wisconsin uses a "0" for Contact ID
                ' Non value except Wisconsin.  All others should change irregulars to Staff Member
            Case 31 ' Massachusetts uses a "0" for Contact ID
            Case Else
                SQL = "Delete from [Contact Codes] WHERE [Contact Codes].ContactID = 0;"
                GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        End Select

        '------------------------------------
        '   Update ISService Codes
        '-----------------------------------
        SQL = "Delete from [ISService Codes]"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        For Value = 1 To 23
            SQL = "Insert into [ISService Codes] (ISServiceCodeID,ISDescription) Values (" & Value & ",'" & ISServiceCodes(Value) & "')"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        Next

        '----------------------------------------
        '
        '   Update Community Service Codes
        '
        '----------------------------------------
        SQL = "Delete from [CommunityServices]"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        For Value = 1 To 8
            SQL = "Insert into [CommunityServices] (CommunityServiceID,CommunityDesc) Values (" & Value & ",'" & CommunityServiceCodes(Value) & "')"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        Next

        '-------------------------------
        '
        '   Update Community Goals
        '
        '-----------------------------------
        If GarvadorApp.State <> 34 Then    ' Texas has a problem
            SQL = "Delete from [Community Goal Codes]"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
            For Value = 1 To 10
                SQL = "Insert into [Community Goal Codes] (GoalID,Goal) Values (" & Value & ",'" & CommunityGoalCodes(Value) & "')"
                GarvadorApp.DataClient.ExecuteNonQuery(SQL)
            Next
        End If

        '-------------------------------------------------
        '
        '   Update outcome scores
        '
        '--------------------------------------------------
        SQL = "Update [Outcome Scores] Set OutcomeScore = 'Dropped' where OutcomeScoreID = -1"
        ' The row is renamed first, then read back. If no row with ID -1 exists, the read returns
        ' Nothing and the row is inserted, so there is exactly one "Dropped" row either way.
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        SQL = "SELECT [Outcome Scores].OutcomeScore From [Outcome Scores] WHERE ((([Outcome Scores].OutcomeScoreID)=-1));"
        Result = GarvadorApp.DataClient.ExecuteScalar(SQL)
        If Result = Nothing Then
            SQL = "Insert Into [Outcome Scores] (OutcomeScoreID,OutcomeScore) Values (-1,'Dropped')"
            GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        End If
        ' Score ID 0 is removed and any goal history pointing at it is moved to -1. After this no
        ' history row refers to the deleted score.
        SQL = "Delete From [Outcome Scores] WHERE [Outcome Scores].OutcomeScoreID=0"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)
        SQL = "Update [Consumer Goal History] Set OutcomeScore = -1 Where OutcomeScore = 0"
        GarvadorApp.DataClient.ExecuteNonQuery(SQL)

        txtOutput.Text &= "Finished!"
        MessageBox.Show(Me, "Your report configuration has been corrected." & vbCrLf & vbCrLf &
        "It's recommended that you review your disability and service " & vbCrLf &
        "configurations and then review corresponding consumer data " & vbCrLf &
        "before generating reports.", "Configuration Modified", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' This is the second success path: it returns True after a confirmed correction. The
        ' state-specific check is not run here.
        CheckReportConfig = True
    End Function


#End Region
End Class
