' Builds a report that counts the people served in a date range, grouped by zip code, state and
' county, and writes the result into an Excel template. The constructor reads the start and stop
' dates from the report arguments and creates an empty one-table DataSet. DoReport then runs
' CollectData to fill that table and ExcelDump to write it out, in that order. CollectData puts
' one row per person active in the period into a temporary table, takes its distinct
' zip/state/county combinations, and counts the matching people for each. ExcelDump fills a
' summary sheet with the period and site details, then copies each result row onto the GeoData
' sheet.
Imports System
Imports System.Data
Imports System.Collections.Specialized
Imports GARVADOR.Core
Imports fenvibex.DataTools


<CLSCompliant(false)>Public Class cGeographicClientProfile
    Inherits cReportBase

#Region "Member Variables"
    Protected m_dThisStartDate As Date
    ''' <summary>
    ''' Holds the day after the requested stop date; ExcelDump subtracts that day again when it
    ''' prints the period.
    ''' </summary>
    Protected m_dThisStopDate As Date
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    Protected m_dsGeoProfile As DataSet
    Protected m_oPeople As cColPerson
    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer

#End Region

#Region "Public Properties"
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property dsGeoProfile() As DataSet
        Get
            Return m_dsGeoProfile
        End Get
    End Property
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' The column order State, County, Zip, NumberServed matters, because ExcelDump writes the
    ''' cells by column index. Call this only after m_dsGeoProfile has been created, as the
    ''' constructor does.
    ''' </summary>
    Private Sub BuildDataSet()
        Dim dt As DataTable
        dt = New DataTable
        With dt
            .TableName = "GeographicClientProfile"
            With .Columns
                .Add("State", Type.GetType("System.String")).DefaultValue = ""
                .Add("County", Type.GetType("System.String")).DefaultValue = ""
                .Add("Zip", Type.GetType("System.String")).DefaultValue = ""
                .Add("NumberServed", Type.GetType("System.Int32")).DefaultValue = 0
            End With
        End With
        m_dsGeoProfile.Tables.Add(dt)
    End Sub

    Public Sub New(ByVal _oApp As GARVADOR.Core.IApplication, ByRef _oReportArgs As NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
        ' A missing or unparseable StartDate argument makes CDate throw here, so the report cannot
        ' be built.
        m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
        ' A stop date of March 31 becomes April 1 at midnight, so the whole last day falls inside
        ' the range passed to ActiveDuringPeriod.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID
        With Me
            .m_oPeople = New GARVADOR.Core.cColPerson(_oApp.DataClient, False)
            .m_dsGeoProfile = New DataSet
            ' The BuildDataSet sub builds an empty dataset with
            ' tables and columns but no data.  We fill the dataset 
            ' with the CollectData function.
            .BuildDataSet()
        End With
    End Sub

    Public Function CollectData() As Boolean
        Try
            Dim oPerson As cPerson
            Dim oPeople As cColPerson
            Dim dTempTable As DataTable
            Dim dTempTableDist As DataTable
            oPeople = New cColPerson(m_oApp.DataClient, False)
            oPeople.CollectAll("", Date.MinValue)
            ' The progress bar is sized to every collected person, because each one advances it
            ' once whether or not it is active.
            RaiseEventStatusBarInitProgress(oPeople.Count)

            dTempTable = New DataTable
            dTempTable.Columns.Add("Zip")
            dTempTable.Columns.Add("State")
            dTempTable.Columns.Add("County")
            For Each oPerson In oPeople
                ' Only people active in the period get a row. Rows that share a location are kept,
                ' so the Compute call below can count them.
                If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                    Dim dr As DataRow = dTempTable.NewRow
                    dr("Zip") = oPerson.ZipCode
                    dr("State") = oPerson.StateID
                    dr("County") = oPerson.CountyID
                    dTempTable.Rows.Add(dr)
                End If
                RaiseEventStatusBarIncreaseProgress()
            Next
            'Now create your distinct list based on these 3 columns 
            dTempTableDist = fenvibex.DataTools.CDataClientBase.SelectDTDistinct(dTempTable, New String() {"Zip", "State", "County"})
            ' Progress restarts, this time with one step per distinct location.
            RaiseEventStatusBarInitProgress(dTempTableDist.Rows.Count)
            For Each row As DataRow In dTempTableDist.Rows
                Dim dr As DataRow = Me.dsGeoProfile.Tables("GeographicClientProfile").NewRow()
                ' The temporary columns hold text, so this comparison relies on late-bound
                ' conversion. An ID of zero or less is shown as N/A; any other ID is replaced by
                ' the name read from the States table.
                If row("State") > 0 Then
                    dr("State") = m_oApp.DataClient.ExecuteScalar("Select StateName from States where StateID = " & CInt(row("State")))
                Else
                    dr("State") = "N/A"
                End If

                If row("County") > 0 Then
                    dr("County") = m_oApp.DataClient.ExecuteScalar("Select County from Counties where CountyID = " & CInt(row("County")))
                Else
                    dr("County") = "N/A"
                End If

                ' Counts the temporary rows with the same raw zip, state ID and county ID, not the
                ' looked-up names. Single quotes in the zip are doubled so the filter expression
                ' parses. For example, three active people sharing zip 12345, state 5 and county 7
                ' give NumberServed = 3.
                dr("NumberServed") = dTempTable.Compute("Count(Zip)", "Zip = ('" & row("Zip").ToString().Replace("'", "''") & "') AND State = '" & row("State") & "' AND County = '" & row("County") & "'")
                dr("Zip") = row("Zip")
                Me.dsGeoProfile.Tables("GeographicClientProfile").Rows.Add(dr)
                RaiseEventStatusBarIncreaseProgress()
            Next

        Catch Exc As Exception
            Throw Exc
        End Try
    End Function

    ''' <summary>
    ''' CollectData must finish before ExcelDump, which reads only what CollectData stored in
    ''' m_dsGeoProfile.
    ''' </summary>
    Protected Overrides Sub DoReport()
        RaiseEventReportStatusMessage("Geographic Client Profile")
        RaiseEventStatusBarText("Collecting Data")
        RaiseEventReportStatusMessage("Step 1 of 2:  Collecting Data")
        CollectData()
        RaiseEventStatusBarText("Creating Report")
        RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        ExcelDump()
        RaiseEventStatusBarText("Report Finished")
        RaiseEventReportStatusMessage("Geographic Client Profile Finished")
    End Sub

#Region "Excel Dumps"
    Public Sub ExcelDump()
        Dim i As Integer = 0
        Dim iCurrRow As Integer = 3
        Dim dr As DataRow
        Dim sTemplateFile As String
        Dim dAccessVersion As Decimal
        Dim oVersion As Object
        Try
            RaiseEventStatusBarInitProgress(m_dsGeoProfile.Tables("GeographicClientProfile").Rows.Count)

            ' Excel opens a copy of the template file, created through late binding, so the
            ' template itself is not changed.
            sTemplateFile = CreateTemplateCopy("GeographicClientProfile.xls", Nothing, True)
        
            ExcelApp = CreateObject("Excel.Application")
            ExcelApp.Workbooks.Open(sTemplateFile)

            oVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)
            ' A missing, null or non-numeric Access version leaves dAccessVersion at 0, so screen
            ' updating stays on.
            If IsNothing(oVersion) OrElse IsDBNull(oVersion) Then
                oVersion = 0
            End If
            If IsNumeric(oVersion) Then
                dAccessVersion = CDec(oVersion)
            End If
            If dAccessVersion >= 14 Then
                ExcelApp.Screenupdating = False
            End If
            ExcelApp.Sheets("Summary").Select()
            ' The printed stop date subtracts the day the constructor added, so the sheet shows
            ' the stop date the user entered.
            ExcelApp.ActiveSheet.Cells(6, 1) = "Report Period: " & m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")
            Dim oSiteProfile As cSiteProfile
            oSiteProfile = New cSiteProfile(m_oApp.DataClient)
            oSiteProfile.Load()
            ExcelApp.ActiveSheet.Cells(8, 1) = oSiteProfile.CenterName
            ExcelApp.ActiveSheet.Cells(9, 1) = oSiteProfile.Address

            Dim sCityLine As String = ""
            ' Builds a line such as "City, ST 12345-6789". The city and zip parts are left out
            ' when empty, and the state code is looked up by the site's StateID.
            If oSiteProfile.City <> Nothing Then
                sCityLine = oSiteProfile.City.Trim
            End If
            If sCityLine.Length > 0 Then
                sCityLine = sCityLine & ", "
            End If
            sCityLine = sCityLine & Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select StateCode from States where StateID = " & oSiteProfile.StateID.ToString))

            If oSiteProfile.ZipCode <> Nothing Then
                sCityLine = sCityLine & " " & oSiteProfile.ZipCode.Trim
                If oSiteProfile.Zip9 <> Nothing Then
                    sCityLine = sCityLine & "-" & oSiteProfile.Zip9
                End If
            End If
            ExcelApp.ActiveSheet.Cells(10, 1) = sCityLine

            ExcelApp.ActiveSheet.Cells(16, 1) = "Created: " & System.DateTime.Now.ToString("MMMM d yyyy h:mm tt")
            ExcelApp.ActiveSheet.Cells(16, 4) = "By: " & Me.m_oApp.User.Initials
            ExcelApp.ActiveSheet.Cells(16, 6) = "Software Version: " & Me.m_oApp.DisplayVersion
            ' The summary names the Access file path or the SQL server and database, depending on
            ' the server type.
            If Me.m_oApp.ServerType = GARVADOR.Core.DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database File: " & Me.m_oApp.AccessPath
            Else
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database: " & Me.m_oApp.SQLServer & ", " & Me.m_oApp.SQLDb
            End If
            ' Data rows start at sheet row 4.
            iCurrRow = 4
            ExcelApp.Sheets("GeoData").Select()
            For Each dr In m_dsGeoProfile.Tables("GeographicClientProfile").Rows
                Dim iColumnCount As Integer
                iColumnCount = Me.m_dsGeoProfile.Tables("GeographicClientProfile").Columns.Count
                i = 1
                Do Until i > iColumnCount
                    ' Table column i-1 goes to sheet column i, so State, County, Zip and
                    ' NumberServed land in columns 1 to 4.
                    ExcelApp.ActiveSheet.Cells(iCurrRow, i) = dr(i - 1)
                    i = i + 1
                Loop
                iCurrRow = iCurrRow + 1
                RaiseEventStatusBarIncreaseProgress()
            Next
            ExcelApp.ActiveSheet.Rows("5:4").Select()
            ExcelApp.Selection.AutoFilter()
            ExcelApp.ActiveSheet.Cells(1, 1).Select()

            If dAccessVersion >= 14 Then
                ExcelApp.Screenupdating = True
            End If
            ' Excel becomes visible with the workbook left open, so the user takes over the
            ' finished report.
            ExcelApp.Visible = True
        Catch Exc As Exception
            Throw Exc
        End Try
    End Sub
#End Region
#End Region

End Class
