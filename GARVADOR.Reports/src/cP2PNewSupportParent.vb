''' <summary>
''' Builds a list of the people whose service 18 or 20 ended within a chosen date range, and writes
''' it to an Excel workbook. The constructor reads the range from the report arguments and creates
''' an empty four-column table. DoReport then calls ClearBadData, CalculateData and ExcelDump in
''' that order. CalculateData fills one table row for each distinct query row, turning county,
''' diagnosis and gender codes into text. ExcelDump copies those rows into a copy of a template and
''' fills a Summary sheet with site details.
''' </summary>
<System.CLSCompliant(False)> Public Class cP2PNewSupportParent
    Inherits cReportBase

    Protected m_dThisStartDate As Date
    Protected m_dThisStopDate As Date
    ''' <summary>
    ''' Set to the one-year window ending where this range starts; no shown method reads it.
    ''' </summary>
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    Protected m_dsParentMatches As DataSet
    Protected m_oPeople As GARVADOR.Core.cColPerson

    Protected m_iUserID As Integer

    Protected m_iAnonymousID As Integer

    ''' <summary>
    ''' This report gives no mailing-list output.
    ''' </summary>
    Public Overrides ReadOnly Property MailingListSupported As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns the working DataSet itself, so a caller sees rows as CalculateData adds them.
    ''' </summary>
    Public ReadOnly Property dsParentMatches As DataSet
        Get
            Return m_dsParentMatches
        End Get
    End Property

    Public Sub New(_oApp As GARVADOR.Core.IApplication, ByRef _oReportArgs As Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
        Me.m_dThisStartDate = CDate(Me.m_oReportArgs.Get("StartDate"))
        ' One day is added so the query's "enddate <" bound still includes records that end at any
        ' time on the chosen stop day. ExcelDump subtracts the day again when it shows the range.
        Me.m_dThisStopDate = CDate(Me.m_oReportArgs.Get("StopDate")).AddDays(1)

        Me.m_iUserID = _oApp.User.UserID

        Me.m_iAnonymousID = Me.m_oApp.AnonPersonID

        Me.m_dLastStopDate = Me.m_dThisStartDate
        ' If StartDate is day D, the previous window runs from D minus one year up to D.
        Me.m_dLastStartDate = Me.m_dLastStopDate.AddYears(-1)

        With Me
            .m_oPeople = New GARVADOR.Core.cColPerson(_oApp.DataClient, False)
            .m_dsParentMatches = New DataSet
            Call .BuildDataSet()
        End With
    End Sub
    ''' <summary>
    ''' The column order County, Diagnosis, Age, Gender matters, because ExcelDump writes values by
    ''' position into sheet columns 1 to 4. With these defaults, a field that is never assigned
    ''' shows as an empty string or 0.
    ''' </summary>
    Private Sub BuildDataSet()
        Dim dt As New DataTable
        dt.TableName = "NewSupportParents"
        With dt.Columns
            .Add("County", Type.GetType("System.String")).DefaultValue = ""
            .Add("Diagnosis", Type.GetType("System.String")).DefaultValue = ""
            .Add("Age", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Gender", Type.GetType("System.String")).DefaultValue = ""
        End With
        Me.m_dsParentMatches.Tables.Add(dt)
    End Sub
    Protected Overrides Sub DoReport()

        RaiseEventReportStatusMessage("New Support Parents Report Started")
        ClearBadData()
        RaiseEventReportStatusMessage("Step 1 of 2:  Calculating Individual Services")
        CalculateData()
        RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        ExcelDump()
        RaiseEventReportStatusMessage("New Support Parents Report Finished")
    End Sub
    ''' <summary>
    ''' Permanently deletes junction rows with no PersonID from the database, every time the report
    ''' runs, before any data is read.
    ''' </summary>
    Private Sub ClearBadData()
        Dim strSQL As String = ""

        strSQL = "Delete from [People-Services-Referrals Junction] where PersonID is null"
        Me.m_oApp.DataClient.ExecuteNonQuery(strSQL)

    End Sub

    Private Function CalculateData() As Boolean
        Dim bSucceed As Boolean = False
        Try

            ' DISTINCT applies to the whole selected row, so a person appears once for each
            ' different combination of disability, age, county and gender in the range. Rows with
            ' OutcomeScore -1 are left out, but rows with a null OutcomeScore are kept.
            Dim sql As String = "Select distinct psr.DisabilityID, psr.age, people.CountyID, psr.gender,psr.personid" _
                              & " from [People-Services-Referrals Junction] psr inner join [People] on psr.personid = people.personid" _
                              & " Where ServiceID in (18,20) AND psr.enddate >= " & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) _
                               & " And psr.enddate < " & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And (OutcomeScore <> -1 or OutcomeScore is Null)"
            Dim dta As IDbDataAdapter
            Dim dt_people As New DataTable
            Dim ds As New DataSet

            dta = Me.m_oApp.DataClient.DataAdapter(sql)
            dta.Fill(ds)

            RaiseEventStatusBarText("Calculating Data")
            ' The progress bar expects one increase for each query row, and the loop raises
            ' exactly one for each row.
            RaiseEventStatusBarInitProgress(ds.Tables(0).Rows.Count)
            For Each dr1 As DataRow In ds.Tables(0).Rows
                Dim dr_new As DataRow
                dr_new = Me.m_dsParentMatches.Tables("NewSupportParents").NewRow
                ' A null age is copied as DBNull, which replaces the column's default of 0.
                dr_new("Age") = dr1("Age")

                ' Looks up the county name with a separate query for each row. A null or
                ' non-numeric CountyID gives an empty county.
                If Not IsDBNull(dr1("CountyID")) AndAlso IsNumeric(dr1("Countyid")) Then
                    dr_new("County") = Convert.ToString(Me.m_oApp.DataClient.ExecuteScalar("Select County from Counties where CountyID = " & CInt(dr1("CountyID"))))
                Else
                    dr_new("County") = ""
                End If

                If Not IsDBNull(dr1("DisabilityID")) Then
                    dr_new("Diagnosis") = GARVADOR.Core.cDisabilityCode.GetName(Me.m_oApp.DataClient, CInt(dr1("DisabilityID")))
                Else
                    dr_new("Diagnosis") = ""
                End If

                If Not IsDBNull(dr1("Gender")) Then
                    ' A gender code other than the three handled here leaves the column at its
                    ' default empty string.
                    Select Case CInt(dr1("Gender"))
                        Case GARVADOR.Core.Constants.Gender.Female
                            dr_new("Gender") = "Female"
                        Case GARVADOR.Core.Constants.Gender.Male
                            dr_new("Gender") = "Male"
                        Case GARVADOR.Core.Constants.Gender.Other
                            dr_new("Gender") = "Other"
                    End Select
                Else
                    dr_new("Gender") = ""
                End If

                Me.m_dsParentMatches.Tables("NewSupportParents").Rows.Add(dr_new)
                RaiseEventStatusBarIncreaseProgress()
            Next

            ' The function only returns True; any failure is raised to the caller instead, and
            ' DoReport ignores the return value.
            bSucceed = True
        Catch exThrown As Exception
            Throw exThrown
        End Try

        Return bSucceed

    End Function

    Public Sub ExcelDump()

        Dim i As Integer = 0
        Dim start_row As Integer = 9

        Try
            Dim _strTemplateCopy As String = Me.CreateTemplateCopy("New Support Parents.xls", Nothing, True)
            ' Excel is driven through late-bound COM automation, so Excel must be installed where
            ' the report runs.
            Me.ExcelApp = CreateObject("Excel.Application")
            Me.ExcelApp.Workbooks.Open(_strTemplateCopy)

            Me.ExcelApp.Sheets("Summary").Select()

            ' Shows the inclusive range the user chose, with StopDate and not the extra day added
            ' for the query.
            Dim _strMonth As String = Me.m_dThisStartDate & "-" & Me.m_dThisStopDate.AddDays(-1)

            Me.ExcelApp.ActiveSheet.Cells(6, 1) = " "
            Dim oProfile As New GARVADOR.Core.cSiteProfile(Me.m_oApp.DataClient)
            oProfile.Load()
            Me.ExcelApp.ActiveSheet.Cells(8, 1) = oProfile.CenterName
            Me.ExcelApp.ActiveSheet.Cells(9, 1) = oProfile.Address
            Dim strCityStateZip As String = ""
            ' In VB, comparing a String to Nothing also treats an empty string as Nothing, so a
            ' blank city, zip or Zip9 is skipped. For example, city "X", state "ST", zip "12345"
            ' and Zip9 "6789" give "X, ST 12345-6789".
            If oProfile.City <> Nothing Then strCityStateZip = oProfile.City.Trim()
            If strCityStateZip.Length > 0 Then strCityStateZip &= ", "
            strCityStateZip &= Convert.ToString(Me.m_oApp.DataClient.ExecuteScalar("Select StateCode from States where StateID = " & oProfile.StateID.ToString))
            If oProfile.ZipCode <> Nothing Then
                strCityStateZip &= " " & oProfile.ZipCode.Trim
                If oProfile.Zip9 <> Nothing Then
                    strCityStateZip &= "-" & oProfile.Zip9
                End If
            End If
            Me.ExcelApp.ActiveSheet.Cells(10, 1) = strCityStateZip

            Me.ExcelApp.ActiveSheet.Cells(16, 1) = "Created: " & Date.Now.ToString("MMMM d yyyy h:mm tt")
            Me.ExcelApp.ActiveSheet.Cells(16, 4) = "By: " & Me.m_oApp.User.Initials
            Me.ExcelApp.ActiveSheet.Cells(16, 6) = "Software Version: " & Me.m_oApp.DisplayVersion

            If Me.m_oApp.ServerType = GARVADOR.Core.DatabaseType.Access Then
                Me.ExcelApp.ActiveSheet.Cells(18, 1) = "Database File: " & Me.m_oApp.AccessPath
            Else
                Me.ExcelApp.ActiveSheet.Cells(18, 1) = "Database: " & Me.m_oApp.SQLServer() & ", " & Me.m_oApp.SQLDb
            End If

            Me.ExcelApp.Sheets("New Support Parents").Select()

            ' Detail rows start at sheet row 5, so the third table row lands on row 7.
            start_row = 5
            Dim oCurrentUser As New GARVADOR.Core.cDatabaseUser(Me.m_oApp.DataClient)
            oCurrentUser.Load(Me.m_iUserID)
            With Me.ExcelApp
                .ActiveSheet.Cells(1, 1) = "New Support Parents for " & oProfile.CenterName
                .ActiveSheet.Cells(2, 1) = _strMonth
                Dim dr_parents As DataRow

                Dim iCountCols As Integer = 0

                For Each dr_parents In m_dsParentMatches.Tables("NewSupportParents").Rows
                    iCountCols = Me.m_dsParentMatches.Tables("NewSupportParents").Columns().Count()
                    For i = 1 To iCountCols
                        ' Sheet columns are 1-based and DataRow indexes are 0-based, so column i
                        ' receives field i - 1.
                        .ActiveSheet.Cells(start_row, i) = dr_parents(i - 1)
                    Next
                    start_row = start_row + 1
                Next
                ' Rows("5:4") selects rows 4 and 5, and AutoFilter is applied from that selection.
                .ActiveSheet.Rows("5:4").Select()
                .Selection.AutoFilter()
                .ActiveSheet.Cells(1, 1).Select()
                ' The workbook is shown to the user and left open; nothing here saves or closes
                ' it.
                .Visible = True
            End With
        Catch exThrown As Exception
            Throw exThrown
        End Try

    End Sub

End Class
