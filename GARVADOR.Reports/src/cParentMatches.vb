' Builds a parent-matches report and writes it to Excel. The constructor reads the date range from
' the report arguments and creates a one-table DataSet. DoReport first deletes referral junction
' rows whose PersonID is null. CalculateData then queries ServiceID 1 referrals that have a
' positive PersonID2 and an end date inside the range, and turns each one into a
' County/Diagnosis/Age/Gender row by looking up display names. ExcelDump fills the template's
' "Summary" sheet and copies those rows onto its "Parent Matches" sheet, so BuildDataSet must run
' before CalculateData, and CalculateData before ExcelDump.
Imports GARVADOR.Core
Imports fenvibex.DataTools
Imports System.Text
Imports System.Data.OleDb

<CLSCompliant(False)>
Public Class cParentMatches
    Inherits cReportBase

    Protected m_dThisStartDate As Date
    Protected m_dThisStopDate As Date
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    Protected m_dsParentMatches As DataSet
    Protected m_oPeople As cColPerson
    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer

    Public Overrides ReadOnly Property MailingListSupported As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property dsParentMatches As DataSet
        Get
            Return m_dsParentMatches
        End Get
    End Property

    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As Collections.Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
        m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
        ' One day is added to make an exclusive upper bound: a StopDate of the 31st becomes the
        ' 1st, and the query's "enddate < 1st" still keeps referrals ending at any time on the
        ' 31st.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)

        ' The user ID is kept so that ExcelDump can load the matching cDatabaseUser later.
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID

        ' The previous period ends where this one begins and starts exactly one year earlier.
        m_dLastStopDate = m_dThisStartDate
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)

        With Me
            .m_oPeople = New cColPerson(_oApp.DataClient, False)
            .m_dsParentMatches = New DataSet
            .BuildDataSet()
        End With
    End Sub

    ''' <summary>
    ''' Column order matters because ExcelDump writes cells by column index, putting County,
    ''' Diagnosis, Age and Gender in Excel columns 1 to 4.
    ''' </summary>
    Private Sub BuildDataSet()
        Dim dtParentMatches As New DataTable

        dtParentMatches.TableName = "ParentMatches"
        With dtParentMatches.Columns
            .Add("County", Type.GetType("System.String")).DefaultValue = ""
            .Add("Diagnosis", Type.GetType("System.String")).DefaultValue = ""
            .Add("Age", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Gender", Type.GetType("System.String")).DefaultValue = ""
        End With
        m_dsParentMatches.Tables.Add(dtParentMatches)
    End Sub

    Protected Overrides Sub DoReport()
        RaiseEventReportStatusMessage("Parent Matches Report Started")

        ' This permanently removes database rows on every report run, before any data is read.
        ClearBadData()

        RaiseEventReportStatusMessage("Step 1 of 2:  Calculating Individual Services")
        CalculateData()

        RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        ExcelDump()

        RaiseEventReportStatusMessage("Parent Matches Report Finished")
    End Sub


    Private Sub ClearBadData()
        'Clear out bad data in Referral junction
        Dim sSql As String = ""

        sSql = "Delete from [People-Services-Referrals Junction] where PersonID is null"
        m_oApp.DataClient.ExecuteNonQuery(sSql)
    End Sub

    ''' <summary>
    ''' The function returns True once every row is added; any exception is rethrown to the caller
    ''' instead of producing False.
    ''' </summary>
    Private Function CalculateData() As Boolean
        Dim bResult As Boolean = False

        Try
            'Get the list of parents
            Dim sSQL As String = "Select psr.DisabilityID, psr.Age, people.CountyID, psr.gender from [People-Services-Referrals Junction] psr " _
                                & "inner join [People] on psr.personid = people.personid " _
                                & "Where personID2 is not null and personID2 > 0 and ServiceID = 1 " _
                                & "AND psr.enddate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) _
                                & " And psr.enddate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)

            Dim dtParentMatches As New DataTable
            Dim dsParentMatches As New DataSet()

            ' Fill creates Tables(0) with exactly the four selected columns, and the loop below
            ' reads them by name.
            m_oApp.DataClient.DataAdapter(sSQL).Fill(dsParentMatches)

            RaiseEventStatusBarText("Calculating Data")
            RaiseEventStatusBarInitProgress(dsParentMatches.Tables(0).Rows.Count)

            For Each drMatch As DataRow In dsParentMatches.Tables(0).Rows
                Dim drThisRow As DataRow = m_dsParentMatches.Tables("ParentMatches").NewRow

                ' Age is copied unchanged, so a null age stays null instead of taking the column
                ' default of 0.
                drThisRow("Age") = drMatch("Age")

                'Get the County
                If Not IsDBNull(drMatch("CountyID")) AndAlso IsNumeric(drMatch("Countyid")) Then
                    ' This runs one scalar query per row, and Convert.ToString turns a missing
                    ' county into an empty string.
                    drThisRow("County") = Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select County from Counties where CountyID = " & CInt(drMatch("CountyID"))))
                Else
                    drThisRow("County") = ""
                End If

                'Get the diagnosis
                If Not IsDBNull(drMatch("DisabilityID")) Then
                    ' The disability ID is converted to a display name through cDisabilityCode for
                    ' each row.
                    drThisRow("Diagnosis") = cDisabilityCode.GetName(m_oApp.DataClient, CInt(drMatch("DisabilityID")))
                Else
                    drThisRow("Diagnosis") = ""
                End If

                'Get the Gender
                If Not IsDBNull(drMatch("Gender")) Then
                    ' A gender code that matches none of these cases leaves the column at its
                    ' default empty string.
                    Select Case CInt(drMatch("Gender"))
                        Case Constants.Gender.Female
                            drThisRow("Gender") = "Female"
                        Case Constants.Gender.Male
                            drThisRow("Gender") = "Male"
                        Case Constants.Gender.Other
                            drThisRow("Gender") = "Other"
                    End Select
                Else

                    drThisRow("Gender") = ""
                End If

                ' Rows are only ever appended, so a second call would add every match again as a
                ' duplicate.
                m_dsParentMatches.Tables("ParentMatches").Rows.Add(drThisRow)
                RaiseEventStatusBarIncreaseProgress()
            Next

            bResult = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bResult
    End Function

    Public Sub ExcelDump()
        Dim j As Integer = 0
        Dim i As Integer = 9

        Try
            Dim sNewFile As String = CreateTemplateCopy("Parent Matches.xls", Nothing, True)

            'Create the Excel Object
            ExcelApp = CreateObject("Excel.Application")

            'Add a workbook. 
            ExcelApp.Workbooks.Open(sNewFile)
            ExcelApp.Sheets("Summary").Select()

            'Add the date range and center info
            Dim sDateRange As String
            ' One day is subtracted again so that the displayed range shows the inclusive stop
            ' date the user entered.
            sDateRange = (m_dThisStartDate & "-" & m_dThisStopDate.AddDays(-1))

            ExcelApp.ActiveSheet.Cells(6, 1) = " "

            Dim oSiteProfile As New cSiteProfile(m_oApp.DataClient)
            oSiteProfile.Load()

            ExcelApp.ActiveSheet.Cells(8, 1) = (oSiteProfile.CenterName)
            ExcelApp.ActiveSheet.Cells(9, 1) = (oSiteProfile.Address)
            Dim sAddress As String = ""
            ' With no city, the address line begins directly with the state code and has no
            ' leading comma.
            If oSiteProfile.City <> Nothing Then sAddress = oSiteProfile.City.Trim
            If sAddress.Length > 0 Then sAddress = sAddress & ", "
            sAddress = sAddress & System.Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select StateCode from States where StateID = " & oSiteProfile.StateID.ToString))
            If oSiteProfile.ZipCode <> Nothing Then
                sAddress = sAddress & " " & oSiteProfile.ZipCode.Trim
                ' The Zip9 suffix is added only when a ZipCode exists, which gives a result such
                ' as "City, ST 12345-6789".
                If oSiteProfile.Zip9 <> Nothing Then sAddress = sAddress & "-" & oSiteProfile.Zip9
            End If
            ExcelApp.ActiveSheet.Cells(10, 1) = (sAddress)

            ExcelApp.ActiveSheet.Cells(16, 1) = ("Created: " & Date.Now.ToString("MMMM d yyyy h:mm tt"))
            ExcelApp.ActiveSheet.Cells(16, 4) = ("By: " & m_oApp.User.Initials)
            ExcelApp.ActiveSheet.Cells(16, 6) = ("Software Version: " & m_oApp.DisplayVersion)
            If m_oApp.ServerType = DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(18, 1) = ("Database File: " & m_oApp.AccessPath)
            Else
                ExcelApp.ActiveSheet.Cells(18, 1) = ("Database: " & m_oApp.SQLServer & ", " & m_oApp.SQLDb)
            End If

            ExcelApp.Sheets("Parent Matches").Select()
            ' Data rows start at sheet row 5, below the title in row 1 and the date range in row
            ' 2.
            i = 5

            Dim oUser As New cDatabaseUser(m_oApp.DataClient)
            oUser.Load(m_iUserID)

            Dim oSheet As Object = ExcelApp

            ExcelApp.ActiveSheet.Cells(1, 1) = "Parent Matches for " & oSiteProfile.CenterName
            ExcelApp.ActiveSheet.Cells(2, 1) = (sDateRange)

            For Each drMatch As DataRow In m_dsParentMatches.Tables("ParentMatches").Rows
                For j = 1 To m_dsParentMatches.Tables("ParentMatches").Columns.Count
                    ' The DataRow items are zero-based while Excel cells are one-based, so column
                    ' j receives item j-1.
                    ExcelApp.ActiveSheet.Cells(i, j) = (drMatch.Item(j - 1))
                Next
                i = i + 1
            Next

            ' Rows 4 through 5 are selected and AutoFilter is toggled on that selection.
            ExcelApp.ActiveSheet.Rows("5:4").Select()
            ExcelApp.Selection.AutoFilter()

            ExcelApp.ActiveSheet.Cells(1, 1).Select()
            ' The workbook is left open and shown to the user instead of being saved or closed
            ' here.
            ExcelApp.Visible = True
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

End Class
