Imports fenvibex.DataTools
Imports fenvibex.DataTools.Ftp

' An example of the WinFormControls that no program of the suite uses: one form hosting the flat
' and nullable date pickers, the phone and social-security inputs, the transparent panel, the
' DataGrid cMinotroGrid, a DataGridView with the date-picker and number columns, the FTP list view
' and the folder browser.
' Usage: WinFormControls.Example.exe [ftp=HOST:PORT,USER,PASSWORD] [close=SECONDS]   (examples/WinFormControls/run.sh)
Module Program

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for common dialogs such as the folder
    ''' browser.
    ''' </summary>
    <STAThread>
    Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Dim form As New Form With {.Text = "WinFormControls example", .Width = 900, .Height = 640}
        Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
        form.Controls.Add(panel)
        ' The fill panel was added first, so the bottom label docks first and the panel takes only
        ' the space left above it.
        Dim status As New Label With {.Dock = DockStyle.Bottom, .Height = 22}
        form.Controls.Add(status)

        Dim flat As New FlatDateTimePicker With {.Width = 150}
        Dim nullable As New NullableDateTimePicker With {.Width = 150}
        ' Each change of the check state shows the picker's DataBoundValue, or "(none)" when it
        ' has no value.
        AddHandler nullable.CheckedChanged, Sub() status.Text = "nullable date: " & If(nullable.DataBoundValue.HasValue, nullable.DataBoundValue.Value.ToShortDateString(), "(none)")
        Dim phone As New PhoneNumberInput With {.Width = 200}
        Dim ssn As New txtSocialInput With {.Width = 120}
        AddHandler ssn.Leave, Sub() status.Text = "social security number " & If(ssn.IsValid, "valid: ", "invalid: ") & ssn.Text
        Panel.Controls.AddRange(New Control() {Caption("FlatDateTimePicker"), flat, Caption("NullableDateTimePicker"), nullable,
                                               Caption("PhoneNumberInput"), phone, Caption("txtSocialInput"), ssn})

        ' A transparent panel laid over a coloured one: the colour shows through it.
        Dim back As New Panel With {.BackColor = Color.LightSteelBlue, .Size = New Size(200, 60)}
        ' The label's transparent background and the filling glass panel let the blue of back show
        ' through.
        Dim glass As New TransparentPanel With {.Dock = DockStyle.Fill}
        glass.Controls.Add(New Label With {.Text = "TransparentPanel", .AutoSize = True, .BackColor = Color.Transparent})
        back.Controls.Add(glass)
        panel.Controls.Add(back)

        Dim people As New DataTable("People")
        people.Columns.Add("Name", GetType(String))
        people.Columns.Add("Born", GetType(Date))
        people.Columns.Add("Hours", GetType(Decimal))
        ' Visual Basic date literals are always month/day/year, so this is 12 April 1961 in any
        ' culture.
        people.Rows.Add("Ann Smith", #4/12/1961#, 7.5D)
        ' Bob's Hours is DBNull to show how the number column displays a null.
        people.Rows.Add("Bob Jones", #9/30/1975#, DBNull.Value)

        Dim oldGrid As New cMinotroGrid With {.Size = New Size(400, 110), .CaptionText = "cMinotroGrid", .DataSource = people}
        panel.Controls.Add(oldGrid)

        ' With AutoGenerateColumns off, only the three columns added below appear, each bound
        ' through its DataPropertyName.
        Dim grid As New DataGridView With {.Size = New Size(420, 110), .AutoGenerateColumns = False}
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .HeaderText = "Name"})
        grid.Columns.Add(New DataGridViewDateTimePickerColumn("MM/dd/yyyy") With {.DataPropertyName = "Born", .HeaderText = "Born"})
        Dim hours As New DataGridViewNumberTextColumn With {.DataPropertyName = "Hours", .HeaderText = "Hours"}
        ' Bob's DBNull hours show as an empty cell, and a cell committed as "" maps back to DBNull
        ' rather than being parsed as a Decimal.
        hours.DefaultCellStyle.DataSourceNullValue = DBNull.Value
        hours.DefaultCellStyle.NullValue = ""
        grid.Columns.Add(hours)
        grid.DataSource = people
        panel.Controls.Add(grid)

        Dim ftpList As New FtpListView With {.Size = New Size(420, 120)}
        AddHandler ftpList.StatusMessage, Sub(s, m) status.Text = "ftp: " & m
        ' Exception may be Nothing, so its message is appended only when one is present.
        AddHandler ftpList.FtpError, Sub(s, e) status.Text = "ftp error: " & e.Message & If(e.Exception Is Nothing, "", " (" & e.Exception.Message & ")")
        panel.Controls.Add(ftpList)

        Dim browse As New Button With {.Text = "Browse for a folder...", .AutoSize = True}
        AddHandler browse.Click, Sub()
                                     Dim dlg As New FolderBrowserEx(form, "Pick a folder", Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), False)
                                     If dlg.ShowDialog() = DialogResult.OK Then status.Text = "folder: " & dlg.SelectedPath
                                 End Sub
        panel.Controls.Add(browse)

        For Each arg As String In args
            ' A count of 2 splits only at the first "=", so the value keeps any later "=".
            ' Arguments named other than ftp or close are ignored.
            Dim pair() As String = arg.Split({"="c}, 2)
            If pair(0) = "ftp" Then
                ' The parts are taken by position: server (HOST:PORT), user name, then password.
                Dim login() As String = pair(1).Split(","c)
                ' Connecting waits until the form is on screen, and the listing is fetched only
                ' when Connect returns True.
                AddHandler form.Shown, Sub()
                                           If ftpList.Connect(New FtpCredentials With {.Server = login(0), .UserName = login(1), .Password = login(2)}, "/") Then ftpList.GetListing(ftpList.WorkingFolder)
                                       End Sub
            ElseIf pair(0) = "close" Then
                ' The interval is in milliseconds, so close=5 gives 5000, and Tick runs on the
                ' form's thread.
                Dim closer As New Timer With {.Interval = CInt(pair(1)) * 1000}
                AddHandler closer.Tick, Sub()
                                            ' The grid keeps its new-row placeholder, so the two
                                            ' people give a count of 3.
                                            Console.WriteLine("example shown: {0} rows in each grid, {1} FTP item(s), status '{2}'", grid.Rows.Count, ftpList.Items.Count, status.Text)
                                            form.Close()
                                        End Sub
                closer.Start()
            End If
        Next

        ' Run shows the form and pumps messages until it closes, and the Shown and Tick handlers
        ' run inside this loop.
        Application.Run(form)
    End Sub

    Private Function Caption(ByVal text As String) As Label
        ' The top padding of 6 lowers the caption text beside the taller input next to it in the
        ' flow.
        Return New Label With {.Text = text, .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
    End Function
End Module
