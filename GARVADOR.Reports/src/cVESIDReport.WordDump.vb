' Fills a copy of a Word report template with figures from the dsVesid data set and then shows it
' in Word. WordDump starts Word through COM automation and opens the copied template. It writes a
' short header, then moves through the template's bookmarks in a fixed order, typing one value at
' each bookmark and keeping running totals in local integers, which it types into the matching
' total bookmarks. Single values come from one row of the DemographicData, DisabilityData,
' PeopleServed and IndividualServices tables, while each CountiesServed row becomes a new row of a
' Word table. The class or its base must supply dsVesid, WordApp, m_oApp and the report dates
' before the call, and the method leaves the filled document open in Word.
Imports GARVADOR.Core

Partial Public Class cVESIDReport
    Inherits cReportBase

    ''' <summary>
    ''' The method runs from top to bottom and returns nothing. Only the version lookup and the
    ''' header are wrapped in Try blocks, so an exception anywhere else ends the method with Word
    ''' still running and the document filled up to that point.
    ''' </summary>
    Public Sub WordDump()
        ' iIndex is never assigned in this method, so it keeps the Integer default of 0 and every
        ' single-row lookup below reads the first row of its table; each of those tables must hold
        ' at least one row.
        Dim iIndex As Integer

        'get template copy and save filename
        Dim sFileName As String = CreateTemplateCopy("NYS ACCES-VR Report Part 2.doc")

        ' Word is created by late binding, so each call on WordApp below is resolved at run time
        ' and an unknown member only fails when that line runs. An instance created this way stays
        ' hidden until its window is made visible at the end, so the user does not watch it being
        ' filled.
        WordApp = CreateObject("Word.Application")

        ' dVersionNumber stays 0 unless the lookup below returns something numeric, and 0 leaves
        ' the reading-mode option alone.
        Dim dVersionNumber As Decimal = Decimal.Zero

        ' oResult starts as Nothing so that a failed lookup falls through to the Nothing check
        ' below.
        Dim oResult As Object = Nothing

        Try
            ' Any exception from the AccessInterop calls is caught and dropped by the empty Catch,
            ' leaving oResult as Nothing and letting the report continue.
            oResult = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())
        Catch axcp As System.Exception

        End Try

        ' Nothing and DBNull are both turned into 0 here, so the IsNumeric test always has a value
        ' to check and the version comes out as zero.
        If (IsNothing(oResult) OrElse IsDBNull(oResult)) Then
            oResult = 0
        End If

        ' A result that fails IsNumeric, such as text with no number in it, leaves dVersionNumber
        ' at 0; a numeric result such as 16 is converted with CDec.
        If IsNumeric(oResult) Then
            dVersionNumber = CDec(oResult)
        End If

        ' The test is strictly greater than 14: a value of 14 leaves the option unchanged, while
        ' 15 or 16 sets AllowReadingMode to False. This is done before Documents.Open, so the
        ' setting is already in place when the copy opens.
        If dVersionNumber > 14 Then
            WordApp.Application.Options.AllowReadingMode = False
        End If

        ' Opening the copy makes it the ActiveDocument that the header step uses. All later GoTo
        ' and TypeText calls act on Word's current Selection, so they depend on this document
        ' staying the active one.
        WordApp.Documents.Open(sFileName)

        ' All three header fields share one Try with an empty Catch. If a bookmark is missing or
        ' the query fails, the header fields after that point are skipped without notice, but the
        ' body of the report is still filled.
        Try
            ' Selecting a bookmark moves the shared Selection onto it, and the TypeText that
            ' follows writes there. Each header field uses this select-then-type pair.
            WordApp.ActiveDocument.Bookmarks("NameofCenter").Select()
            ' Top 1 with no ORDER BY returns a single center name even when the table holds
            ' several rows, and the database decides which row that is.
            Dim sCenterNameSQL As String = "SELECT Top 1 [Site Profile].CenterName FROM [Site Profile]"
            Dim oName As Object = m_oApp.DataClient.ExecuteScalar(sCenterNameSQL)
            ' A DBNull center name is replaced by a single space, so TypeText gets a string rather
            ' than a DBNull object.
            If IsDBNull(oName) Then
                oName = " "
            End If
            WordApp.selection.Typetext(oName)
            WordApp.ActiveDocument.Bookmarks("ReportPeriod").Select()
            ' The period is typed as the start date, a dash, and the day before m_dThisStopDate,
            ' each in its default string form. For example, a stop date of 2/1 shows 1/31 as the
            ' end.
            WordApp.selection.Typetext(m_dThisStartDate & "-" & m_dThisStopDate.AddDays(-1))
            WordApp.ActiveDocument.Bookmarks("VersionNumber").Select()
            ' The application's DisplayVersion goes into the VersionNumber bookmark, which is the
            ' last header field.
            WordApp.selection.Typetext(m_oApp.DisplayVersion)

        Catch Excep As System.Exception

        End Try

        'demographic data
        WordApp.Selection.GoTo(-1, , , "SecA1")
        ' In GoTo, -1 is Word's bookmark target and the fourth argument names the bookmark, so
        ' each GoTo/TypeText pair writes one value at one named place. The template must contain
        ' every bookmark used from here on, because a failed GoTo is outside any Try. CStr of a
        ' DBNull cell also throws, so every column read here must hold a value.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_Under6")))
        ' The section A total is seeded from the first age column by implicit conversion from the
        ' Object cell. Each later column is added with CInt. For example, counts of 2, 10, 5, 30,
        ' 8 and 1 give 56 in SecATotal.
        Dim iA1 As Integer = dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_Under6")
        WordApp.Selection.GoTo(-1, , , "SecA2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_6to17")))
        iA1 = iA1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_6to17"))
        WordApp.Selection.GoTo(-1, , , "SecA3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_18to22")))
        iA1 = iA1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_18to22"))
        WordApp.Selection.GoTo(-1, , , "SecA4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_23to54")))
        iA1 = iA1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_23to54"))
        WordApp.Selection.GoTo(-1, , , "SecA5")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_55andUp")))
        iA1 = iA1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_55andUp"))
        WordApp.Selection.GoTo(-1, , , "SecA6")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_Unknown")))
        iA1 = iA1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Age_Unknown"))
        WordApp.Selection.GoTo(-1, , , "SecATotal")
        ' The total is typed from the local sum rather than read from the data, so it always
        ' equals the sum of the six cells above it.
        WordApp.Selection.TypeText(CStr(iA1))

        WordApp.Selection.GoTo(-1, , , "SecB1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Gender_Female")))
        WordApp.Selection.GoTo(-1, , , "SecB2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Gender_Male")))
        WordApp.Selection.GoTo(-1, , , "SecB3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Gender_Unknown")))
        WordApp.Selection.GoTo(-1, , , "SecBTotal")
        ' Section B keeps no running variable. The three cells are added as Objects with
        ' late-bound +, which adds them as numbers when the columns are numeric; for example, 40 +
        ' 35 + 2 types 77.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Gender_Female") + dsVesid.Tables("DemographicData").Rows(iIndex).Item("Gender_Male") + dsVesid.Tables("DemographicData").Rows(iIndex).Item("Gender_Unknown")))

        WordApp.Selection.GoTo(-1, , , "SecC1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_AmerIndian")))
        ' Section C follows the same pattern as A: eight race columns are summed into iC1. For
        ' example, 1, 3, 20, 0, 50, 10, 4 and 2 give 90 in SecCTotal.
        Dim iC1 As Integer = dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_AmerIndian")
        WordApp.Selection.GoTo(-1, , , "SecC2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Asian")))
        iC1 = iC1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Asian"))
        WordApp.Selection.GoTo(-1, , , "SecC3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Black")))
        iC1 = iC1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Black"))
        WordApp.Selection.GoTo(-1, , , "SecC4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Pacific")))
        iC1 = iC1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Pacific"))
        WordApp.Selection.GoTo(-1, , , "SecC5")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_White")))
        iC1 = iC1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_White"))
        WordApp.Selection.GoTo(-1, , , "SecC6")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Hispanic")))
        iC1 = iC1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Hispanic"))
        WordApp.Selection.GoTo(-1, , , "SecC7")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_TwoOrMore")))
        iC1 = iC1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_TwoOrMore"))
        WordApp.Selection.GoTo(-1, , , "SecC8")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Other")))
        iC1 = iC1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Race_Other"))
        WordApp.Selection.GoTo(-1, , , "SecCTotal")
        WordApp.Selection.TypeText(CStr(iC1))

        WordApp.Selection.GoTo(-1, , , "SecD1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_FullTime")))
        ' Nine employment columns are summed into iD1, seeded from Employment_FullTime. The total
        ' is typed with ToString, which gives the same text as CStr for an Integer.
        Dim iD1 As Integer = dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_FullTime")
        WordApp.Selection.GoTo(-1, , , "SecD2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_PartTime")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_PartTime"))
        WordApp.Selection.GoTo(-1, , , "SecD3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_LookingForJob")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_LookingForJob"))
        WordApp.Selection.GoTo(-1, , , "SecD4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_UnemployedNotLooking")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_UnemployedNotLooking"))
        WordApp.Selection.GoTo(-1, , , "SecD5")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Student")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Student"))
        WordApp.Selection.GoTo(-1, , , "SecD6")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Retired")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Retired"))
        WordApp.Selection.GoTo(-1, , , "SecD7")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_SegregatedProgram")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_SegregatedProgram"))
        WordApp.Selection.GoTo(-1, , , "SecD8")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Other")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Other"))
        WordApp.Selection.GoTo(-1, , , "SecD9")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Unknown")))
        iD1 = iD1 + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Employment_Unknown"))
        WordApp.Selection.GoTo(-1, , , "SecDTotal")
        WordApp.Selection.TypeText(iD1.ToString())

        ' Section E starts its total at zero and adds every column, including the first, with
        ' CInt. The result is the same kind of sum as in A, C and D, taken over eleven education
        ' columns.
        Dim iE As Integer = 0

        WordApp.Selection.GoTo(-1, , , "SecE1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_NotEnrolled")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_NotEnrolled"))
        WordApp.Selection.GoTo(-1, , , "SecE2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_PreK")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_PreK"))
        WordApp.Selection.GoTo(-1, , , "SecE3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_K8")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_K8"))
        WordApp.Selection.GoTo(-1, , , "SecE4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_SomeHighSchool")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_SomeHighSchool"))
        WordApp.Selection.GoTo(-1, , , "SecE5")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_CompletedHighSchool")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_CompletedHighSchool"))
        WordApp.Selection.GoTo(-1, , , "SecE6")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_SomeCollege")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_SomeCollege"))
        WordApp.Selection.GoTo(-1, , , "SecE7")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_BusinessTrade")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_BusinessTrade"))
        WordApp.Selection.GoTo(-1, , , "SecE8")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_AssocDegree")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_AssocDegree"))
        WordApp.Selection.GoTo(-1, , , "SecE9")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_BachDegree")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_BachDegree"))
        WordApp.Selection.GoTo(-1, , , "SecE10")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_MastersDegree")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_MastersDegree"))
        WordApp.Selection.GoTo(-1, , , "SecE11")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_Unknown")))
        iE = iE + CInt(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Education_Unknown"))
        WordApp.Selection.GoTo(-1, , , "SecETotal")
        WordApp.Selection.TypeText(iE.ToString())

        ' Section G totals only two cells, Veterans and NonVeterans.
        Dim iG As Integer = 0
        WordApp.Selection.GoTo(-1, , , "SecG1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Veterans")))
        ' Veterans goes through CStr and then CInt, so a stored 12 becomes "12" and then 12 again.
        iG = CInt(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("Veterans")))
        WordApp.Selection.GoTo(-1, , , "SecG2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("NonVeterans")))
        ' Adding the NonVeterans text to an Integer makes Visual Basic convert the string to a
        ' number before adding, so 12 veterans and 30 non-veterans show 42 in SecGTotal.
        iG += CStr(dsVesid.Tables("DemographicData").Rows(iIndex).Item("NonVeterans"))
        WordApp.Selection.GoTo(-1, , , "SecGTotal")
        WordApp.Selection.TypeText(iG.ToString())


        'disability data - part 2
        Dim iGroupSubtotal As Integer = 0
        ' iGroupSubtotal holds the subtotal of one disability group at a time and is reset to 0 after
        ' each group. iDisabilityTotal collects the group subtotals for SecIIF.
        Dim iDisabilityTotal As Integer = 0
        WordApp.Selection.GoTo(-1, , , "SecIIA1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_MentalRetardation")))
        ' The cognitive group subtotal is seeded from its first column by implicit conversion, and
        ' the other four cognitive columns are added to it.
        iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_MentalRetardation")
        WordApp.Selection.GoTo(-1, , , "SecIIA2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_TBI")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_TBI"))
        WordApp.Selection.GoTo(-1, , , "SecIIA3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_LearningDisability")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_LearningDisability"))
        WordApp.Selection.GoTo(-1, , , "SecIIA4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_Autism")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_Autism"))
        WordApp.Selection.GoTo(-1, , , "SecIIA5")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_Other")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Cognitive_Other"))
        WordApp.Selection.GoTo(-1, , , "SecIIATotal")
        WordApp.Selection.TypeText(iGroupSubtotal.ToString())
        ' The first group's subtotal is assigned, not added, to iDisabilityTotal, which starts the
        ' grand total; every later group adds to it.
        iDisabilityTotal = iGroupSubtotal
        iGroupSubtotal = 0

        WordApp.Selection.GoTo(-1, , , "SecIIB1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_SpinalCordInjury")))
        ' The physical group sets iGroupSubtotal again from its first column. Its thirteen
        ' columns, SecIIB1 to SecIIB13, add up to the subtotal typed at SecIIBTotal.
        iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_SpinalCordInjury")
        WordApp.Selection.GoTo(-1, , , "SecIIB2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Neuromuscular")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Neuromuscular"))
        WordApp.Selection.GoTo(-1, , , "SecIIB3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Orthopedic")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Orthopedic"))
        WordApp.Selection.GoTo(-1, , , "SecIIB4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_CerebralPalsy")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_CerebralPalsy"))
        WordApp.Selection.GoTo(-1, , , "SecIIB5")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_SpinaBifida")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_SpinaBifida"))
        WordApp.Selection.GoTo(-1, , , "SecIIB6")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_OtherBirthAnom")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_OtherBirthAnom"))
        WordApp.Selection.GoTo(-1, , , "SecIIB7")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Epilepsy")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Epilepsy"))
        WordApp.Selection.GoTo(-1, , , "SecIIB8")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_MuscularDystrophy")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_MuscularDystrophy"))
        WordApp.Selection.GoTo(-1, , , "SecIIB9")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Amputation")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Amputation"))
        WordApp.Selection.GoTo(-1, , , "SecIIB10")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_BackInjury")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_BackInjury"))
        WordApp.Selection.GoTo(-1, , , "SecIIB11")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_HIVAIDS")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_HIVAIDS"))
        WordApp.Selection.GoTo(-1, , , "SecIIB12")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Environmental")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Environmental"))
        WordApp.Selection.GoTo(-1, , , "SecIIB13")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Other")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Physical_Other"))
        WordApp.Selection.GoTo(-1, , , "SecIIBTotal")
        WordApp.Selection.TypeText(iGroupSubtotal.ToString())
        ' With a cognitive subtotal of 5 and a physical subtotal of 3, the grand total holds 8
        ' after this line.
        iDisabilityTotal = iDisabilityTotal + iGroupSubtotal
        iGroupSubtotal = 0

        WordApp.Selection.GoTo(-1, , , "SecIIC1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_MentalIllness")))
        ' The mental group has four columns, SecIIC1 to SecIIC4, summed in the same way.
        iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_MentalIllness")
        WordApp.Selection.GoTo(-1, , , "SecIIC2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_EmotionalBehavioral")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_EmotionalBehavioral"))
        WordApp.Selection.GoTo(-1, , , "SecIIC3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_SubstanceAbuse")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_SubstanceAbuse"))
        WordApp.Selection.GoTo(-1, , , "SecIIC4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_Other")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Mental_Other"))
        WordApp.Selection.GoTo(-1, , , "SecIICTotal")
        WordApp.Selection.TypeText(iGroupSubtotal.ToString())
        ' The mental subtotal joins the grand total before the reset, so SecIIF includes it.
        iDisabilityTotal = iDisabilityTotal + iGroupSubtotal
        iGroupSubtotal = 0

        WordApp.Selection.GoTo(-1, , , "SecIID1")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_Blindness")))
        ' The sensory group has six columns, SecIID1 to SecIID6, summed in the same way.
        iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_Blindness")
        WordApp.Selection.GoTo(-1, , , "SecIID2")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_LowVision")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_LowVision"))
        WordApp.Selection.GoTo(-1, , , "SecIID3")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_Deafness")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_Deafness"))
        WordApp.Selection.GoTo(-1, , , "SecIID4")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_HardofHearing")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_HardofHearing"))
        WordApp.Selection.GoTo(-1, , , "SecIID5")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_DeafBlind")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_DeafBlind"))
        WordApp.Selection.GoTo(-1, , , "SecIID6")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_Other")))
        iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Sensory_Other"))
        WordApp.Selection.GoTo(-1, , , "SecIIDTotal")
        WordApp.Selection.TypeText(iGroupSubtotal.ToString())
        iDisabilityTotal = iDisabilityTotal + iGroupSubtotal
        iGroupSubtotal = 0

        WordApp.Selection.GoTo(-1, , , "SecIIETotal")
        ' Group E has no parts: Multiple_Disabilities is typed straight into its total bookmark.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Multiple_Disabilities")))
        ' The value is held as the group subtotal only so it can be added below; it is not reset
        ' afterwards because nothing reads it again.
        iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(iIndex).Item("Multiple_Disabilities")
        iDisabilityTotal = iDisabilityTotal + iGroupSubtotal

        ' SecIIF is the sum of the A, B, C and D subtotals plus Multiple_Disabilities. With
        ' A=5, B=3, C=2, D=1 and E=4, this field shows 15.
        WordApp.Selection.GoTo(-1, , , "SecIIF")
        ' The grand total is typed only after all five groups have been added, so this GoTo must
        ' stay after the Multiple_Disabilities step.
        WordApp.Selection.TypeText(iDisabilityTotal.ToString())

        'PeopleServed modifications - part 3
        WordApp.Selection.GoTo(-1, , , "SecIIIA1VR")
        ' The SecIIIA1 and SecIIIA2 rows copy their VR, Other, Mult and Tot columns straight from
        ' PeopleServed; no totals are worked out for them here.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesCSRVR")))
        WordApp.Selection.GoTo(-1, , , "SecIIIA1Other")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesCSROther")))
        WordApp.Selection.GoTo(-1, , , "SecIIIA1Mult")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesCSRMult")))
        WordApp.Selection.GoTo(-1, , , "SecIIIA1Tot")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesCSRTot")))

        WordApp.Selection.GoTo(-1, , , "SecIIIA2VR")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesIRVR")))
        WordApp.Selection.GoTo(-1, , , "SecIIIA2Other")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesIROther")))
        WordApp.Selection.GoTo(-1, , , "SecIIIA2Mult")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesIRMult")))
        WordApp.Selection.GoTo(-1, , , "SecIIIA2Tot")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesIRTot")))

        ' These three accumulators build the VR, Other and Mult cells of row D. Each starts from
        ' the A3 value for its column and then gains the B and C values.
        Dim VR4items As Integer = 0
        Dim Other4items As Integer = 0
        Dim Mult4items As Integer = 0

        WordApp.Selection.GoTo(-1, , , "SecIIIA3VR")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesTotVR")))
        ' VR4items is seeded from the A3 VR cell by implicit conversion from the Object, and the
        ' next two accumulators are seeded the same way.
        VR4items = dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesTotVR")
        WordApp.Selection.GoTo(-1, , , "SecIIIA3Other")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesTotOther")))
        Other4items = dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesTotOther")
        WordApp.Selection.GoTo(-1, , , "SecIIIA3Mult")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesTotMult")))
        Mult4items = dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilitiesTotMult")

        WordApp.Selection.GoTo(-1, , , "SecIIIA")
        ' SecIIIA shows its own PeopleServed_WDisabilities column and is not computed from the A1
        ' to A3 cells.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_WDisabilities")))

        WordApp.Selection.GoTo(-1, , , "SecIIIB")
        ' SecIIIB shows its overall figure from the data, while its VR, Other and Mult parts also
        ' feed the row D accumulators below.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_FamilyMembers")))
        WordApp.Selection.GoTo(-1, , , "SecIIIBVR")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_FamilyMembersVR")))
        ' For example, an A3 VR value of 10 plus 4 family members for VR gives VR4items = 14 at
        ' this point.
        VR4items += CInt(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_FamilyMembersVR"))
        WordApp.Selection.GoTo(-1, , , "SecIIIBOther")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_FamilyMembersOther")))
        Other4items += CInt(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_FamilyMembersOther"))
        WordApp.Selection.GoTo(-1, , , "SecIIIBMult")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_FamilyMembersMult")))
        Mult4items += CInt(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_FamilyMembersMult"))

        WordApp.Selection.GoTo(-1, , , "SecIIIC")
        ' Row C works like row B: its overall figure is copied from the data, and its three parts
        ' are added to the accumulators.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_NonDisBusiness")))
        WordApp.Selection.GoTo(-1, , , "SecIIICVR")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_NonDisBusinessVR")))
        ' Continuing the example, 1 non-disabled business for VR brings VR4items to 15, which
        ' SecIIIDVR will show.
        VR4items += CInt(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_NonDisBusinessVR"))
        WordApp.Selection.GoTo(-1, , , "SecIIICOther")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_NonDisBusinessOther")))
        Other4items += CInt(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_NonDisBusinessOther"))
        WordApp.Selection.GoTo(-1, , , "SecIIICMult")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_NonDisBusinessMult")))
        ' The Mult value is added as text, which Visual Basic converts to a number first. For
        ' example, Mult values of 6 for A3, 2 for B and 1 for C give 9.
        Mult4items += CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_NonDisBusinessMult"))

        WordApp.Selection.GoTo(-1, , , "SecIIID")
        ' SecIIID shows PeopleServed_TotalReceiving from the data, while its VR, Other and Mult
        ' cells show the sums built above. The row's overall figure and its three parts therefore
        ' come from different sources.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_TotalReceiving")))
        WordApp.Selection.GoTo(-1, , , "SecIIIDVR")
        WordApp.Selection.TypeText(CStr(VR4items))
        WordApp.Selection.GoTo(-1, , , "SecIIIDOther")
        WordApp.Selection.TypeText(CStr(Other4items))
        WordApp.Selection.GoTo(-1, , , "SecIIIDMult")
        WordApp.Selection.TypeText(CStr(Mult4items))

        WordApp.Selection.GoTo(-1, , , "SecIIIE")
        ' SecIIIE shows the same PeopleServed_TotalReceiving column as SecIIID.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_TotalReceiving")))

        Dim iReturningAndStarted As Integer = 0
        WordApp.Selection.GoTo(-1, , , "SecIIIG")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_CSRReturningServerPriorYear")))
        ' SecIIII is the sum of G and H. For example, 20 returning and 7 started since gives 27.
        iReturningAndStarted = dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_CSRReturningServerPriorYear")
        WordApp.Selection.GoTo(-1, , , "SecIIIH")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_CSRsStartedSince")))
        iReturningAndStarted = iReturningAndStarted + CInt(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_CSRsStartedSince"))

        WordApp.Selection.GoTo(-1, , , "SecIIII")
        WordApp.Selection.TypeText(iReturningAndStarted.ToString())

        'PeopleServed2 - part 3
        WordApp.Selection.GoTo(-1, , , "SecIIIJ")
        ' SecIIIJ copies PeopleServed_BusinessesAgencies as it is, with no total.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(iIndex).Item("PeopleServed_BusinessesAgencies")))

        'individual services offered
        Dim iIVTotal As Integer
        WordApp.Selection.GoTo(-1, , , "SecIVA")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("AdvocacyLegal")))
        ' iIVTotal is declared without a value, and this first assignment sets it. Each of the
        ' following service columns, through SecIVV, is added with CInt.
        iIVTotal = dsVesid.Tables("IndividualServices").Rows(iIndex).Item("AdvocacyLegal")
        WordApp.Selection.GoTo(-1, , , "SecIVB")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Architectural")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Architectural"))
        WordApp.Selection.GoTo(-1, , , "SecIVC")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("AssistiveDevices")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("AssistiveDevices"))
        WordApp.Selection.GoTo(-1, , , "SecIVD")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Children")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Children"))
        WordApp.Selection.GoTo(-1, , , "SecIVE")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Communication")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Communication"))
        WordApp.Selection.GoTo(-1, , , "SecIVF")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Counseling")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Counseling"))
        WordApp.Selection.GoTo(-1, , , "SecIVG")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Family")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Family"))
        WordApp.Selection.GoTo(-1, , , "SecIVH")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Housing")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Housing"))
        WordApp.Selection.GoTo(-1, , , "SecIVI")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("IandR")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("IandR"))
        WordApp.Selection.GoTo(-1, , , "SecIVJ")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("ILSkills")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("ILSkills"))
        WordApp.Selection.GoTo(-1, , , "SecIVK")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Mobility")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Mobility"))
        WordApp.Selection.GoTo(-1, , , "SecIVL")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("PeerCounseling")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("PeerCounseling"))
        WordApp.Selection.GoTo(-1, , , "SecIVM")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("PersonalAssistance")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("PersonalAssistance"))
        WordApp.Selection.GoTo(-1, , , "SecIVN")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Recreational")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Recreational"))
        WordApp.Selection.GoTo(-1, , , "SecIVO")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Transportation")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Transportation"))
        WordApp.Selection.GoTo(-1, , , "SecIVP")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Youth")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Youth"))
        WordApp.Selection.GoTo(-1, , , "SecIVQ")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Vocational")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Vocational"))
        WordApp.Selection.GoTo(-1, , , "SecIVR")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("PlanforSelfSupport")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("PlanforSelfSupport"))
        WordApp.Selection.GoTo(-1, , , "SecIVS")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Business")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Business"))

        'actually part 4
        WordApp.Selection.GoTo(-1, , , "SecIVT")
        ' Bookmarks T, U and V keep adding to the same iIVTotal, so SecIVTotal covers all
        ' twenty-two services, A through V.
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("BenefitsAdvisement")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("BenefitsAdvisement"))
        WordApp.Selection.GoTo(-1, , , "SecIVU")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("VoterReg")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("VoterReg"))
        WordApp.Selection.GoTo(-1, , , "SecIVV")
        WordApp.Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Other")))
        iIVTotal = iIVTotal + CInt(dsVesid.Tables("IndividualServices").Rows(iIndex).Item("Other"))
        WordApp.Selection.GoTo(-1, , , "SecIVTotal")
        ' For example, if every one of the twenty-two service counts were 1, SecIVTotal would show
        ' 22.
        WordApp.Selection.TypeText(iIVTotal.ToString())

        'counties served
        Dim iCountyNumServed As Integer = 0
        ' These four sums feed the Total row of the counties table, one per numeric column.
        Dim iCountyVR As Integer = 0
        Dim iCountyOther As Integer = 0
        Dim iCountyMult As Integer = 0
        ' The cursor is placed at the SecFCounty bookmark. Its table row is the row that the
        ' county rows are inserted under, and it is deleted at the end.
        WordApp.Selection.GoTo(-1, , , "SecFCounty")
        ' Each InsertRowsBelow adds a row under the row holding the selection and selects the new
        ' row, so TypeText writes the county name into its first cell. Counties appear in the same
        ' order as the rows of CountiesServed.
        For Each oRow As DataRow In dsVesid.Tables("CountiesServed").Rows
            WordApp.Selection.InsertRowsBelow(1)
            WordApp.Selection.TypeText(oRow.Item("County"))
            ' MoveRight with Unit 1, Word's character unit, and Count 1 is used after each value
            ' to step on to the next cell. The table must have five columns: County, VR, Other,
            ' Mult and NumServed.
            WordApp.Selection.MoveRight(Unit:=1, Count:=1)
            WordApp.Selection.TypeText(oRow.Item("CountyVR").ToString())
            ' Each count is turned into text with ToString and then back into a number with CInt,
            ' so the typed text and the added number come from the same value; for example, a cell
            ' of 3 is typed as "3" and adds 3.
            iCountyVR = iCountyVR + CInt(oRow.Item("CountyVR").ToString())
            WordApp.Selection.MoveRight(Unit:=1, Count:=1)
            WordApp.Selection.TypeText(oRow.Item("CountyOther").ToString())
            iCountyOther = iCountyOther + CInt(oRow.Item("CountyOther").ToString())
            WordApp.Selection.MoveRight(Unit:=1, Count:=1)
            WordApp.Selection.TypeText(oRow.Item("CountyMult").ToString())
            iCountyMult = iCountyMult + CInt(oRow.Item("CountyMult").ToString())
            WordApp.Selection.MoveRight(Unit:=1, Count:=1)
            WordApp.Selection.TypeText(oRow.Item("NumServed").ToString())
            iCountyNumServed = iCountyNumServed + CInt(oRow.Item("NumServed").ToString())
        Next
        ' The Total row goes below the last county row, or right below the bookmarked row when
        ' there are no counties. For example, two counties with VR values of 3 and 5 give a Total
        ' VR of 8.
        WordApp.Selection.InsertRowsBelow(1)
        WordApp.Selection.TypeText("Total:")
        WordApp.Selection.MoveRight(Unit:=1, Count:=1)
        WordApp.Selection.TypeText(iCountyVR.ToString())
        WordApp.Selection.MoveRight(Unit:=1, Count:=1)
        WordApp.Selection.TypeText(iCountyOther.ToString())
        WordApp.Selection.MoveRight(Unit:=1, Count:=1)
        WordApp.Selection.TypeText(iCountyMult.ToString())
        WordApp.Selection.MoveRight(Unit:=1, Count:=1)
        WordApp.Selection.TypeText(iCountyNumServed.ToString())

        ' When at least one county was written, the cursor returns to the SecFCounty bookmark and
        ' that row is deleted. When there are none, the row stays and the Total row of zeros sits
        ' under it.
        If dsVesid.Tables("CountiesServed").Rows.Count > 0 Then
            WordApp.Selection.GoTo(-1, , , "SecFCounty")
            WordApp.Selection.Rows.Delete()
        End If

        ' Word is shown only after every value has been written. The document is left open, with
        ' the typed changes unsaved, and this method does not close or release WordApp.
        WordApp.activewindow.visible = True

    End Sub

End Class
