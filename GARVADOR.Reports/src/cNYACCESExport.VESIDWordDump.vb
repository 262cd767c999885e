' Fills a copy of a Word report template with counts taken from the dsVesid DataSet, driving Word
' through late-bound automation. WordDump copies the template, starts Word, and turns off reading
' mode when the reported Access version is above 14. It then opens the copy and types the header
' fields inside a Try that swallows errors. For each report cell it jumps to a named bookmark and
' types a value from row i of the DemographicData, DisabilityData, PeopleServed or
' IndividualServices tables, keeping running sums that it types into the matching total bookmarks.
' It then builds the county table from CountiesServed, removes the placeholder row and shows Word.
' The fields dsVesid, m_oApp, m_dThisStartDate, m_dThisStopDate and WordApp must be set before the
' call.
Imports GARVADOR.DBLogic
Imports System.Data.SqlClient

Partial Public Class cNYACCESExport
    Inherits cReportBase

    ''' <summary>
    ''' Builds the whole report in one pass and leaves the filled document open in a visible Word
    ''' window. It does not save or close it. Values are written in bookmark order, but each write
    ''' first jumps to its own bookmark, so the order only matters where a running total is carried
    ''' from one step to the next. Only the header block is wrapped in a Try. An exception raised
    ''' after it leaves this method with Word still running and not yet made visible.
    ''' </summary>
    Public Sub WordDump()

        ' i is never assigned, so it stays 0 and every Rows(i) lookup below reads the first row of
        ' its table. Each of the four tables read through Rows(i) needs at least one row, or the
        ' lookup throws.
        Dim i As Integer
        Dim sPath As String


        ' Running sum of the eight race columns SecC1 to SecC8, typed at SecCTotal.
        Dim iRange As Integer

        ' Word opens the path returned here, so all typing goes into that document.
        sPath = CreateTemplateCopy("NYS ACCES-VR Report Part 2.doc", , True)

        ' WordApp is late-bound through CreateObject, so every Word member used below is resolved
        ' by name at run time. A misspelt member only fails when that line runs. A Word instance
        ' created this way starts hidden, which is why the window is only made visible at the very
        ' end.
        WordApp = CreateObject("Word.Application")

        'this allows us to take the whole document and have it fit 
        'on the screen. 
        With WordApp
            ' iVer stays 0 unless a numeric version is found, and 0 leaves Word's reading-mode
            ' setting as it is.
            Dim iVer As Decimal = 0
            Dim oVer As Object = Nothing
            ' Any failure in the version lookup is swallowed, leaving oVer as Nothing, which the
            ' next line turns into 0.
            Try
                oVer = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)
            Catch ex As Exception
            End Try
            ' Nothing and DBNull both become 0. A non-numeric value passes through but fails
            ' IsNumeric on the next line, so iVer still stays 0.
            If IsNothing(oVer) OrElse IsDBNull(oVer) Then oVer = 0
            If IsNumeric(oVer) Then iVer = oVer
            ' Only versions strictly above 14 change the option. For example, 15 disables reading
            ' mode and 14 leaves it alone. The option is set before the document is opened.
            If iVer > 14 Then
                .Application.Options.AllowReadingMode = False
            End If
        End With

        'open up the word document
        WordApp.Documents.Open(sPath)

        With WordApp
            ' The Try covers only the three header fields. If one fails, for example because a
            ' bookmark is missing or the query errors, the header fields after it are skipped. The
            ' catch is empty, so the body sections below are still filled.
            Try
                'fill in the name of center box
                .ActiveDocument.Bookmarks("NameofCenter").Select()
                ' TOP 1 has no ORDER BY, so when Site Profile holds several rows, the database
                ' decides which CenterName comes back.
                Dim sSQL As String = "SELECT Top 1 [Site Profile].CenterName FROM [Site Profile]"
                Dim oCenter As Object = m_oApp.DataClient.ExecuteScalar(sSQL)
                ' A DBNull center name becomes a single space, so TypeText still receives a string
                ' and the bookmark is left visually blank.
                If IsDBNull(oCenter) Then oCenter = " "
                .selection.Typetext(oCenter)

                'fill in the reporting period.
                .ActiveDocument.Bookmarks("ReportPeriod").Select()
                ' The printed end date is one day before m_dThisStopDate. The stop value is
                ' therefore treated as exclusive, and a stop set to the day after the period
                ' prints the period's last day. The dates are joined with & in their default
                ' string form.
                .selection.Typetext(m_dThisStartDate & "-" & m_dThisStopDate.AddDays(-1))


                'fill in version number
                .ActiveDocument.Bookmarks("VersionNumber").Select()
                ' Stamps the application's display version into the report so the output records
                ' which build produced it.
                .selection.Typetext(m_oApp.DisplayVersion)
            Catch
            End Try

            'Section A1: Demographic Information
            'Age

            Dim iAgeTotal As Integer

            ' GoTo with -1 is Word's go-to-bookmark mode. The selection moves to the named
            ' bookmark, and TypeText inserts the value there. Every section below repeats this
            ' pattern, so each name must match a bookmark in the opened template copy.
            .Selection.GoTo(-1, , , "SecA1")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Age_Under6")))
            ' The first age bucket starts the total by assignment, so no reset is needed before
            ' this section. The five buckets after it are added with CInt.
            iAgeTotal = dsVesid.Tables("DemographicData").Rows(i)("Age_Under6")

            .Selection.GoTo(-1, , , "SecA2")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Age_6to17")))
            iAgeTotal = iAgeTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Age_6to17"))

            .Selection.GoTo(-1, , , "SecA3")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Age_18to22")))
            iAgeTotal = iAgeTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Age_18to22"))

            .Selection.GoTo(-1, , , "SecA4")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Age_23to54")))
            iAgeTotal = iAgeTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Age_23to54"))

            .Selection.GoTo(-1, , , "SecA5")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Age_55andUp")))
            iAgeTotal = iAgeTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Age_55andUp"))

            .Selection.GoTo(-1, , , "SecA6")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Age_Unknown")))
            iAgeTotal = iAgeTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Age_Unknown"))

            .Selection.GoTo(-1, , , "SecATotal")
            ' The age total is computed here, not read from the data. For example, buckets of 1,
            ' 2, 3, 4, 5 and 0 print 15.
            .Selection.TypeText(CStr(iAgeTotal))

            'Section B: Genders of applicants
            .Selection.GoTo(-1, , , "SecB1")
            ' The gender section keeps no running variable. Its total is worked out inline at
            ' SecBTotal.
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Gender_Female")))

            .Selection.GoTo(-1, , , "SecB2")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Gender_Male")))

            .Selection.GoTo(-1, , , "SecB3")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Gender_Unknown")))

            .Selection.GoTo(-1, , , "SecBTotal")
            ' The three gender values are added as Objects with late binding, then converted with
            ' CStr. With numeric columns, for example 4, 5 and 1, SecBTotal shows 10.
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Gender_Female") + dsVesid.Tables("DemographicData").Rows(i)("Gender_Male") + dsVesid.Tables("DemographicData").Rows(i)("Gender_Unknown")))

            'Section C. Race and ethnicity of applicants.
            .Selection.GoTo(-1, , , "SecC1")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_AmerIndian")))
            ' Race total is seeded by assignment from the first race column. The other seven are
            ' added with CInt.
            iRange = dsVesid.Tables("DemographicData").Rows(i)("Race_AmerIndian")

            .Selection.GoTo(-1, , , "SecC2")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_Asian")))
            iRange = iRange + CInt(dsVesid.Tables("DemographicData").Rows(i)("Race_Asian"))

            .Selection.GoTo(-1, , , "SecC3")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_Black")))
            iRange = iRange + CInt(dsVesid.Tables("DemographicData").Rows(i)("Race_Black"))

            .Selection.GoTo(-1, , , "SecC4")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_Pacific")))
            iRange = iRange + CInt(dsVesid.Tables("DemographicData").Rows(i)("Race_Pacific"))

            .Selection.GoTo(-1, , , "SecC5")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_White")))
            iRange = iRange + CInt(dsVesid.Tables("DemographicData").Rows(i)("Race_White"))

            .Selection.GoTo(-1, , , "SecC6")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_Hispanic")))
            iRange = iRange + CInt(dsVesid.Tables("DemographicData").Rows(i)("Race_Hispanic"))

            .Selection.GoTo(-1, , , "SecC7")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_TwoOrMore")))
            iRange = iRange + CInt(dsVesid.Tables("DemographicData").Rows(i)("Race_TwoOrMore"))

            .Selection.GoTo(-1, , , "SecC8")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Race_Other")))
            iRange = iRange + CInt(dsVesid.Tables("DemographicData").Rows(i)("Race_Other"))

            .Selection.GoTo(-1, , , "SecCTotal")
            ' For example, race counts of 1, 2, 3, 0, 10, 4, 2 and 1 print 23 at SecCTotal.
            .Selection.TypeText(CStr(iRange))


            'Section D. Employment Status
            Dim iEmploymentTotal As Integer
            .Selection.GoTo(-1, , , "SecD1")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_FullTime")))
            ' Employment total is seeded by assignment from FullTime. The eight columns after it
            ' are added, for nine buckets in all.
            iEmploymentTotal = dsVesid.Tables("DemographicData").Rows(i)("Employment_FullTime")

            .Selection.GoTo(-1, , , "SecD2")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_PartTime")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_PartTime"))

            .Selection.GoTo(-1, , , "SecD3")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_LookingForJob")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_LookingForJob"))

            .Selection.GoTo(-1, , , "SecD4")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_UnemployedNotLooking")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_UnemployedNotLooking"))

            .Selection.GoTo(-1, , , "SecD5")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_Student")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_Student"))

            .Selection.GoTo(-1, , , "SecD6")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_Retired")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_Retired"))

            .Selection.GoTo(-1, , , "SecD7")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_SegregatedProgram")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_SegregatedProgram"))

            .Selection.GoTo(-1, , , "SecD8")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_Other")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_Other"))

            .Selection.GoTo(-1, , , "SecD9")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Employment_Unknown")))
            iEmploymentTotal = iEmploymentTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Employment_Unknown"))

            .Selection.GoTo(-1, , , "SecDTotal")
            ' ToString on an Integer gives the same text as CStr here. The total covers SecD1 to
            ' SecD9.
            .Selection.TypeText(iEmploymentTotal.ToString)

            'Section E. Educational levels of applicants.  If unable to identify educational level, use 2 unknown.
            Dim iEducationTotal As Integer = 0
            ' The education total starts at 0 and adds all eleven buckets, including
            ' Education_Unknown, so SecETotal equals the sum of SecE1 to SecE11.
            .Selection.GoTo(-1, , , "SecE1")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_NotEnrolled")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_NotEnrolled"))

            .Selection.GoTo(-1, , , "SecE2")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_PreK")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_PreK"))

            .Selection.GoTo(-1, , , "SecE3")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_K8")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_K8"))

            .Selection.GoTo(-1, , , "SecE4")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_SomeHighSchool")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_SomeHighSchool"))

            .Selection.GoTo(-1, , , "SecE5")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_CompletedHighSchool")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_CompletedHighSchool"))

            .Selection.GoTo(-1, , , "SecE6")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_SomeCollege")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_SomeCollege"))

            .Selection.GoTo(-1, , , "SecE7")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_BusinessTrade")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_BusinessTrade"))

            .Selection.GoTo(-1, , , "SecE8")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_AssocDegree")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_AssocDegree"))

            .Selection.GoTo(-1, , , "SecE9")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_BachDegree")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_BachDegree"))

            .Selection.GoTo(-1, , , "SecE10")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_MastersDegree")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_MastersDegree"))

            .Selection.GoTo(-1, , , "SecE11")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Education_Unknown")))
            iEducationTotal = iEducationTotal + CInt(dsVesid.Tables("DemographicData").Rows(i)("Education_Unknown"))

            .Selection.GoTo(-1, , , "SecETotal")
            ' For example, eleven buckets that sum to 57 print 57 at SecETotal.
            .Selection.TypeText(iEducationTotal.ToString)

            'Section G. Veterans and nonveterans (including dependents entitled to military related benefits as non veteran statement)
            Dim iGTotal As Integer = 0
            .Selection.GoTo(-1, , , "SecG1")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("Veterans")))
            ' The value is read as a String and converted back to a number by the Integer
            ' assignment, which relies on Option Strict being off. The addition on the second line
            ' below also converts through String.
            iGTotal = CType(dsVesid.Tables("DemographicData").Rows(i)("Veterans"), String)

            .Selection.GoTo(-1, , , "SecG2")
            .Selection.TypeText(CStr(dsVesid.Tables("DemographicData").Rows(i)("NonVeterans")))
            iGTotal = iGTotal + CType(dsVesid.Tables("DemographicData").Rows(i)("NonVeterans"), String)

            .Selection.GoTo(-1, , , "SecGTotal")
            ' For example, 3 veterans and 40 nonveterans print 43 at SecGTotal.
            .Selection.TypeText(iGTotal.ToString)

            'Section IIA. Individual with above impairment
            Dim iGroupSubtotal As Integer = 0
            ' iGroupSubtotal holds the running subtotal of one disability group (IIA to IID).
            ' iDisabilityTotal collects those subtotals for IIF.
            Dim iDisabilityTotal As Integer = 0
            .Selection.GoTo(-1, , , "SecIIA1")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_MentalRetardation")))
            ' The IIA group reads from DisabilityData, not DemographicData. Its subtotal is seeded
            ' by assignment from the first cognitive column.
            iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_MentalRetardation")

            .Selection.GoTo(-1, , , "SecIIA2")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_TBI")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_TBI"))

            .Selection.GoTo(-1, , , "SecIIA3")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_LearningDisability")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_LearningDisability"))

            .Selection.GoTo(-1, , , "SecIIA4")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_Autism")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_Autism"))

            .Selection.GoTo(-1, , , "SecIIA5")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_Other")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Cognitive_Other"))

            .Selection.GoTo(-1, , , "SecIIATotal")
            ' Prints the IIA subtotal of the five cognitive columns before it is folded into
            ' iDisabilityTotal.
            .Selection.TypeText(iGroupSubtotal.ToString)
            ' The reset below is needed only if a group's first line is changed from an assignment
            ' to an addition. As written, each group starts by overwriting iGroupSubtotal.
            iDisabilityTotal = iGroupSubtotal
            iGroupSubtotal = 0

            'Section IIB. Individual with above impairment (physical)
            .Selection.GoTo(-1, , , "SecIIB1")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_SpinalCordInjury")))
            ' The IIB group begins by overwriting iGroupSubtotal, so the zeroing just before it
            ' has no effect on the result.
            iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(i)("Physical_SpinalCordInjury")

            .Selection.GoTo(-1, , , "SecIIB2")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Neuromuscular")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Neuromuscular"))

            .Selection.GoTo(-1, , , "SecIIB3")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Orthopedic")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Orthopedic"))

            .Selection.GoTo(-1, , , "SecIIB4")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_CerebralPalsy")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_CerebralPalsy"))

            .Selection.GoTo(-1, , , "SecIIB5")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_SpinaBifida")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_SpinaBifida"))

            .Selection.GoTo(-1, , , "SecIIB6")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_OtherBirthAnom")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_OtherBirthAnom"))

            .Selection.GoTo(-1, , , "SecIIB7")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Epilepsy")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Epilepsy"))

            .Selection.GoTo(-1, , , "SecIIB8")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_MuscularDystrophy")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_MuscularDystrophy"))

            .Selection.GoTo(-1, , , "SecIIB9")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Amputation")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Amputation"))

            .Selection.GoTo(-1, , , "SecIIB10")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_BackInjury")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_BackInjury"))

            .Selection.GoTo(-1, , , "SecIIB11")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_HIVAIDS")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_HIVAIDS"))

            .Selection.GoTo(-1, , , "SecIIB12")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Environmental")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Environmental"))

            .Selection.GoTo(-1, , , "SecIIB13")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Other")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Physical_Other"))

            .Selection.GoTo(-1, , , "SecIIBTotal")
            ' The IIB subtotal covers thirteen physical columns, SecIIB1 to SecIIB13.
            .Selection.TypeText(iGroupSubtotal.ToString)
            ' The IIB subtotal is accumulated into iDisabilityTotal before iGroupSubtotal is
            ' reused for IIC.
            iDisabilityTotal = iDisabilityTotal + iGroupSubtotal
            iGroupSubtotal = 0

            'Section C. Individual (mental impairment) with above impairment
            .Selection.GoTo(-1, , , "SecIIC1")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Mental_MentalIllness")))
            ' The IIC group covers the four mental columns and is seeded by assignment like the
            ' other groups.
            iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(i)("Mental_MentalIllness")

            .Selection.GoTo(-1, , , "SecIIC2")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Mental_EmotionalBehavioral")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Mental_EmotionalBehavioral"))

            .Selection.GoTo(-1, , , "SecIIC3")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Mental_SubstanceAbuse")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Mental_SubstanceAbuse"))

            .Selection.GoTo(-1, , , "SecIIC4")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Mental_Other")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Mental_Other"))

            .Selection.GoTo(-1, , , "SecIICTotal")
            .Selection.TypeText(iGroupSubtotal.ToString)
            ' The IIC subtotal joins the running disability total.
            iDisabilityTotal = iDisabilityTotal + iGroupSubtotal
            iGroupSubtotal = 0

            'Section D. Individual (sensory impairment) with above impairment
            .Selection.GoTo(-1, , , "SecIID1")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_Blindness")))
            ' The IID group covers the six sensory columns and is seeded by assignment.
            iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(i)("Sensory_Blindness")

            .Selection.GoTo(-1, , , "SecIID2")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_LowVision")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_LowVision"))

            .Selection.GoTo(-1, , , "SecIID3")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_Deafness")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_Deafness"))

            .Selection.GoTo(-1, , , "SecIID4")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_HardofHearing")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_HardofHearing"))

            .Selection.GoTo(-1, , , "SecIID5")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_DeafBlind")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_DeafBlind"))

            .Selection.GoTo(-1, , , "SecIID6")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_Other")))
            iGroupSubtotal = iGroupSubtotal + CInt(dsVesid.Tables("DisabilityData").Rows(i)("Sensory_Other"))

            .Selection.GoTo(-1, , , "SecIIDTotal")
            .Selection.TypeText(iGroupSubtotal.ToString)
            ' The IID subtotal joins the running disability total, which now holds the IIA to IID
            ' subtotals.
            iDisabilityTotal = iDisabilityTotal + iGroupSubtotal
            iGroupSubtotal = 0

            ' And column (E) for those that have more than one of the above impairments.
            .Selection.GoTo(-1, , , "SecIIETotal")
            .Selection.TypeText(CStr(dsVesid.Tables("DisabilityData").Rows(i)("Multiple_Disabilities")))
            ' Multiple_Disabilities is printed in column E and is added to iDisabilityTotal.
            ' IIF is the sum of the IIA to IID subtotals plus E. For example, subtotals of 5, 3, 2
            ' and 1 with E = 4 give IIF = 15.
            iGroupSubtotal = dsVesid.Tables("DisabilityData").Rows(i)("Multiple_Disabilities")
            iDisabilityTotal = iDisabilityTotal + iGroupSubtotal

            'Total, Section IIF
            .Selection.GoTo(-1, , , "SecIIF")
            ' SecIIF is derived here, not read from the data. It only matches the sum of the
            ' groups because every group subtotal above was added exactly once.
            .Selection.TypeText(iDisabilityTotal.ToString)

            'Section C: Services Provided

            'Table 1: Vocational Rehabilitation (VR) / 
            'Independent Living (IL) status of individuals with disabilities*
            '***

            Dim iVRArrayTotal, iVRMultArrayTotal, iVROtherArrayTotal As Integer

            ' Rows A1 and A2 of Section III are typed straight from PeopleServed and do not feed
            ' any running array total. That includes their own Tot columns.
            .Selection.GoTo(-1, , , "SecIIIA1VR")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesCSRVR")))

            .Selection.GoTo(-1, , , "SecIIIA1Other")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesCSROther")))

            .Selection.GoTo(-1, , , "SecIIIA1Mult")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesCSRMult")))

            .Selection.GoTo(-1, , , "SecIIIA1Tot")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesCSRTot")))

            .Selection.GoTo(-1, , , "SecIIIA2VR")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesIRVR")))

            .Selection.GoTo(-1, , , "SecIIIA2Other")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesIROther")))

            .Selection.GoTo(-1, , , "SecIIIA2Mult")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesIRMult")))

            .Selection.GoTo(-1, , , "SecIIIA2Tot")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesIRTot")))

            ' These three totals start at zero, but each is then overwritten by assignment from
            ' its A3 column below.
            iVRArrayTotal = 0
            iVRMultArrayTotal = 0
            iVROtherArrayTotal = 0

            .Selection.GoTo(-1, , , "SecIIIA3VR")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesTotVR")))
            ' The A3 columns seed the VR, Other and Mult totals. The family-member and
            ' non-disabled-business columns are then added to them.
            iVRArrayTotal = dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesTotVR")


            .Selection.GoTo(-1, , , "SecIIIA3Other")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesTotOther")))
            ' The Other total is seeded from the A3 Other column.
            iVROtherArrayTotal = dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesTotOther")


            .Selection.GoTo(-1, , , "SecIIIA3Mult")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesTotMult")))
            ' The Mult total is seeded from the A3 Mult column.
            iVRMultArrayTotal = dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilitiesTotMult")


            .Selection.GoTo(-1, , , "SecIIIA")
            ' SecIIIA prints the overall count of people with disabilities directly from the data,
            ' with no check against the column totals.
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_WDisabilities")))

            .Selection.GoTo(-1, , , "SecIIIB")
            ' SecIIIB prints the family-member count directly from the data.
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_FamilyMembers")))

            .Selection.GoTo(-1, , , "SecIIIBVR")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_FamilyMembersVR")))
            ' The family-member VR count joins the VR column total.
            iVRArrayTotal = iVRArrayTotal + CInt(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_FamilyMembersVR"))

            .Selection.GoTo(-1, , , "SecIIIBOther")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_FamilyMembersOther")))
            ' The family-member Other count joins the Other column total.
            iVROtherArrayTotal = iVROtherArrayTotal + CInt(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_FamilyMembersOther"))

            .Selection.GoTo(-1, , , "SecIIIBMult")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_FamilyMembersMult")))
            ' The family-member Mult count joins the Mult column total.
            iVRMultArrayTotal = iVRMultArrayTotal + CInt(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_FamilyMembersMult"))

            .Selection.GoTo(-1, , , "SecIIIC")
            ' SecIIIC prints the non-disabled business count directly from the data.
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_NonDisBusiness")))

            .Selection.GoTo(-1, , , "SecIIICVR")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_NonDisBusinessVR")))
            ' The non-disabled business VR count joins the VR column total.
            iVRArrayTotal = iVRArrayTotal + CInt(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_NonDisBusinessVR"))

            .Selection.GoTo(-1, , , "SecIIICOther")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_NonDisBusinessOther")))
            ' The non-disabled business Other count joins the Other column total.
            iVROtherArrayTotal = iVROtherArrayTotal + CInt(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_NonDisBusinessOther"))

            .Selection.GoTo(-1, , , "SecIIICMult")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_NonDisBusinessMult")))
            ' The Mult value is read as a String, and the late-bound addition turns it back into a
            ' number before the Integer assignment.
            iVRMultArrayTotal = iVRMultArrayTotal + CType(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_NonDisBusinessMult"), String)

            .Selection.GoTo(-1, , , "SecIIID")
            ' SecIIID prints PeopleServed_TotalReceiving from the data. SecIIIE below prints the
            ' same column again.
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_TotalReceiving")))

            .Selection.GoTo(-1, , , "SecIIIDVR")
            ' The D row's VR cell is the derived sum of three values. For example, TotVR 10,
            ' FamilyMembersVR 2 and NonDisBusinessVR 1 print 13. Other and Mult follow the same
            ' three-part sum.
            .Selection.TypeText(CStr(iVRArrayTotal))

            .Selection.GoTo(-1, , , "SecIIIDOther")
            .Selection.TypeText(CStr(iVROtherArrayTotal))

            .Selection.GoTo(-1, , , "SecIIIDMult")
            .Selection.TypeText(CStr(iVRMultArrayTotal))


            .Selection.GoTo(-1, , , "SecIIIE")
            ' SecIIIE reuses PeopleServed_TotalReceiving, so it always matches SecIIID.
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_TotalReceiving")))
            ' G. VR Applicants returning from prior
            Dim iReturningAndStarted As Integer = 0
            .Selection.GoTo(-1, , , "SecIIIG")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_CSRReturningServerPriorYear")))
            ' The returning-from-prior-year count seeds the combined figure typed at SecIIII.
            iReturningAndStarted = dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_CSRReturningServerPriorYear")

            .Selection.GoTo(-1, , , "SecIIIH")
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_CSRsStartedSince")))
            iReturningAndStarted = iReturningAndStarted + CInt(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_CSRsStartedSince"))

            .Selection.GoTo(-1, , , "SecIIII")
            ' SecIIII is the sum of SecIIIG and SecIIIH. For example, 7 returning and 3 newly
            ' started print 10.
            .Selection.TypeText(iReturningAndStarted.ToString)

            'I. Businesses and agencies contacted
            .Selection.GoTo(-1, , , "SecIIIJ")
            ' SecIIIJ prints the businesses and agencies count directly, with no total.
            .Selection.TypeText(CStr(dsVesid.Tables("PeopleServed").Rows(i)("PeopleServed_BusinessesAgencies")))

            'Table 2: Types of services provided (may be more than one service per individual)
            'SECTION IV

            Dim iAdvocacyLegal As Integer
            .Selection.GoTo(-1, , , "SecIVA")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("AdvocacyLegal")))
            ' iAdvocacyLegal is the running sum of all 22 Section IV service columns, SecIVA to
            ' SecIVV, not only the first. It is seeded by assignment from AdvocacyLegal.
            iAdvocacyLegal = dsVesid.Tables("IndividualServices").Rows(i)("AdvocacyLegal")

            .Selection.GoTo(-1, , , "SecIVB")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Architectural")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Architectural"))

            .Selection.GoTo(-1, , , "SecIVC")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("AssistiveDevices")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("AssistiveDevices"))

            .Selection.GoTo(-1, , , "SecIVD")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Children")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Children"))

            .Selection.GoTo(-1, , , "SecIVE")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Communication")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Communication"))

            .Selection.GoTo(-1, , , "SecIVF")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Counseling")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Counseling"))

            .Selection.GoTo(-1, , , "SecIVG")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Family")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Family"))

            .Selection.GoTo(-1, , , "SecIVH")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Housing")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Housing"))

            .Selection.GoTo(-1, , , "SecIVI")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("IandR")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("IandR"))

            .Selection.GoTo(-1, , , "SecIVJ")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("ILSkills")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("ILSkills"))

            .Selection.GoTo(-1, , , "SecIVK")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Mobility")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Mobility"))

            .Selection.GoTo(-1, , , "SecIVL")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("PeerCounseling")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("PeerCounseling"))

            .Selection.GoTo(-1, , , "SecIVM")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("PersonalAssistance")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("PersonalAssistance"))

            .Selection.GoTo(-1, , , "SecIVN")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Recreational")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Recreational"))

            .Selection.GoTo(-1, , , "SecIVO")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Transportation")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Transportation"))

            .Selection.GoTo(-1, , , "SecIVP")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Youth")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Youth"))

            .Selection.GoTo(-1, , , "SecIVQ")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Vocational")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Vocational"))

            .Selection.GoTo(-1, , , "SecIVR")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("PlanforSelfSupport")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("PlanforSelfSupport"))

            .Selection.GoTo(-1, , , "SecIVS")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Business")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Business"))

            .Selection.GoTo(-1, , , "SecIVT")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("BenefitsAdvisement")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("BenefitsAdvisement"))

            .Selection.GoTo(-1, , , "SecIVU")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("VoterReg")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("VoterReg"))

            .Selection.GoTo(-1, , , "SecIVV")
            .Selection.TypeText(CStr(dsVesid.Tables("IndividualServices").Rows(i)("Other")))
            iAdvocacyLegal = iAdvocacyLegal + CInt(dsVesid.Tables("IndividualServices").Rows(i)("Other"))

            .Selection.GoTo(-1, , , "SecIVTotal")
            ' SecIVTotal counts services, and one person can add to several columns. For example,
            ' 5 advocacy, 2 housing and 3 other services print 10.
            .Selection.TypeText(iAdvocacyLegal.ToString)

            '**County Data

            Dim iCountiesServed As Integer = 0
            ' Each county column has its own running total, filled only by the loop below and
            ' typed into the final Total row.
            Dim iCountyVrTotal As Integer = 0
            Dim iCountyOtherTotal As Integer = 0
            Dim iCountyMultTotal As Integer = 0

            ' Puts the selection in the template's placeholder county row. The rows inserted below
            ' it are stacked beneath this point.
            .Selection.GoTo(-1, , , "SecFCounty")
            ' Counties are written in the order the CountiesServed rows appear in the table, with
            ' no sorting here.
            For Each dr As DataRow In dsVesid.Tables("CountiesServed").Rows
                ' Each iteration inserts one row below the current selection and fills it, so the
                ' next iteration inserts below the row just written.
                .Selection.InsertRowsBelow(1)
                ' The five values are typed left to right as County, CountyVR, CountyOther,
                ' CountyMult and NumServed. The template table's columns must follow that order.
                .Selection.TypeText(dr("County"))
                .Selection.MoveRight(Unit:=1, Count:=1)
                .Selection.TypeText(dr("CountyVR").ToString)
                ' Each number is converted through its ToString text. A DBNull cell gives an empty
                ' string, which CInt rejects with an exception.
                iCountyVrTotal = iCountyVrTotal + CInt(dr("CountyVR").ToString)
                .Selection.MoveRight(Unit:=1, Count:=1)
                .Selection.TypeText(dr("CountyOther").ToString)
                iCountyOtherTotal = iCountyOtherTotal + CInt(dr("CountyOther").ToString)
                .Selection.MoveRight(Unit:=1, Count:=1)
                .Selection.TypeText(dr("CountyMult").ToString)
                iCountyMultTotal = iCountyMultTotal + CInt(dr("CountyMult").ToString)
                .Selection.MoveRight(Unit:=1, Count:=1)
                .Selection.TypeText(dr("NumServed").ToString)
                ' NumServed adds up into iCountiesServed, which is typed in the Total row's last
                ' column.
                iCountiesServed = iCountiesServed + CInt(dr("NumServed").ToString)
            Next dr

            ' The Total row is always added, even when CountiesServed is empty. In that case it
            ' shows four zeros beneath the untouched placeholder row.
            .Selection.InsertRowsBelow(1)
            .Selection.TypeText("Total:")
            .Selection.MoveRight(Unit:=1, Count:=1)
            .Selection.TypeText(iCountyVrTotal.ToString)
            .Selection.MoveRight(Unit:=1, Count:=1)
            .Selection.TypeText(iCountyOtherTotal.ToString)
            .Selection.MoveRight(Unit:=1, Count:=1)
            .Selection.TypeText(iCountyMultTotal.ToString)
            .Selection.MoveRight(Unit:=1, Count:=1)
            .Selection.TypeText(iCountiesServed.ToString)

            ' When at least one county was written, the method jumps back to the placeholder
            ' bookmark and deletes that row, leaving the county rows followed by the Total row.
            ' With no counties, the placeholder row is kept.
            If dsVesid.Tables("CountiesServed").Rows.Count > 0 Then
                .Selection.GoTo(-1, , , "SecFCounty")
                .Selection.Rows.Delete()
            End If

            ' Makes the Word window visible only after every field is filled, so the user sees the
            ' finished document. It is left open and unsaved for them.
            .activewindow.visible = True

        End With

    End Sub

End Class
