' Edits how each active staff member's hours split across SSA, PartB, GenRev and Other, as
' percentages that must total 100 or be left blank. On load the grid columns are built first, then
' one query fills m_dsData with every active user joined to their allocation row, and its first
' table becomes the grid's source. Row validation rejects negative values and sums other than 0 or
' 100. When the grid reports changed data, every row is written back by UserID as a delete, insert
' or update, then the table is marked unchanged and rebound.
Imports WinFormControls
Imports WinFormControls.DataTableGridView
Imports GARVADOR.Core.UtilityFunctions

Public Class frmHoursAllocation

    ''' <summary>
    ''' Holds the single table loaded by BindForm; the save handler walks its rows, so it must be
    ''' filled before any change is reported.
    ''' </summary>
    Dim m_dsData As DataSet
    '========================================================
    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)

        MyBase.New(_App, My.Resources.ManagerIcon)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub BindForm()
        Dim StrSQL As String
        Dim adp As IDbDataAdapter

        ' The left join keeps every active user in the result even when no allocation row exists,
        ' in which case the four value columns come back null and show as blank cells. The staff
        ' name is built from last and first name through DataClient.IsNullCheck and trimmed.
        StrSQL = "SELECT du.UserID, LTrim(RTrim(" & _
                 GarvadorApp.DataClient.IsNullCheck("[LastName] + "", """, """""") & "" & _
                 " + " & _
                 GarvadorApp.DataClient.IsNullCheck("[Firstname]", """""") & "))" & _
                 " AS StaffName, ha.SSA, ha.PartB, ha.GenRev, ha.Other" & _
                 " From [Database Users] du" & _
                 " left join [Florida Hours Allocation] ha ON (du.UserID = ha.UserID)" & _
                 " Where du.Active = True" & _
                 " ORDER BY " & GarvadorApp.DataClient.IsNullCheck("LastName", "FirstName")

        adp = GarvadorApp.DataClient.DataAdapter(StrSQL)

        m_dsData = New System.Data.DataSet
        adp.Fill(m_dsData)
        ' Marks the freshly loaded rows as unchanged, so only later edits count as changes.
        m_dsData.AcceptChanges()
        dgvData.DataSource = m_dsData.Tables(0)
    End Sub
    Private Sub BuildGrid()
        ' Build the Grid
        Dim col As DataGridViewTextBoxColumn

        'Build identifier columns
        col = New DataGridViewTextBoxColumn
        col.HeaderText = "UserID"
        col.DataPropertyName = "UserID"
        col.Name = "UserID"
        ' Hidden and read-only so each row carries its key for the save and delete statements
        ' without users altering it.
        col.Visible = False
        col.ReadOnly = True
        col.Frozen = True
        dgvData.AddColumn(col)


        col = New DataGridViewTextBoxColumn
        col.HeaderText = "Staff"
        col.DataPropertyName = "StaffName"
        col.Name = "StaffName"
        col.ReadOnly = True
        ' Frozen with the ID column so the name stays in view while scrolling across the value
        ' columns.
        col.Frozen = True
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(col)


        ' The number column is held in a DataGridViewTextBoxColumn variable, so it derives from
        ' that type and takes the same settings.
        col = New DataGridViewNumberTextColumn
        col.HeaderText = "SSA"
        col.DataPropertyName = "SSA"
        col.Name = "SSA"
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        ' A cleared cell is stored as DBNull and shown empty, which is what the validation and
        ' save code test with IsDBNull and IsNull.
        col.DefaultCellStyle.DataSourceNullValue = System.DBNull.Value
        col.DefaultCellStyle.NullValue = ""
        dgvData.AddColumn(col)

        col = New DataGridViewNumberTextColumn
        col.HeaderText = "PartB"
        col.DataPropertyName = "PartB"
        col.Name = "PartB"
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        col.DefaultCellStyle.DataSourceNullValue = System.DBNull.Value
        col.DefaultCellStyle.NullValue = ""
        dgvData.AddColumn(col)

        col = New DataGridViewNumberTextColumn
        col.HeaderText = "GenRev"
        col.DataPropertyName = "GenRev"
        col.Name = "GenRev"
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        col.DefaultCellStyle.DataSourceNullValue = System.DBNull.Value
        col.DefaultCellStyle.NullValue = ""
        dgvData.AddColumn(col)

        col = New DataGridViewNumberTextColumn
        col.HeaderText = "Other"
        col.DataPropertyName = "Other"
        col.Name = "Other"
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        col.DefaultCellStyle.DataSourceNullValue = System.DBNull.Value
        col.DefaultCellStyle.NullValue = ""
        dgvData.AddColumn(col)

    End Sub
    Private Sub frmHoursAllocation_FirstActivated() Handles MyBase.OnFirstActivated
        If dgvData.DataSource IsNot Nothing Then
            dgvData.Focus()
            ' Column 1 is the staff name column, since the hidden UserID column was added first.
            dgvData.Item(1, 0).Selected = True
        End If
    End Sub

    Private Sub frmHoursAllocation_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Columns are built before binding so the table's fields map onto them through
        ' DataPropertyName.
        BuildGrid()
        BindForm()
    End Sub
    '========================================================
   
    Private Sub dgvData_CurrentDataChanged(sender As Object, RowIndex As Integer) Handles dgvData.CurrentDataChanged

        Dim saveCmd As IDbCommand
        Dim recordExists As Boolean
        Dim val As Object
        Dim param As IDbDataParameter
        ' Every row is saved on each change, not just the row at RowIndex, and each row runs its
        ' own count query.
        For Each row As DataRow In m_dsData.Tables(0).Rows

            ' Check if the allocation record already exists in db
            val = GarvadorApp.DataClient.ExecuteScalar("select count(*) from [Florida Hours Allocation] where UserID = " & CInt(row("UserID")).ToString)
            ' A null count is treated as zero, so the row counts as new.
            If (IsDBNull(val)) Then
                val = 0
            End If
            ' A count above zero means a record already exists, so recordExists is True for
            ' existing rows and sends them to the update or delete branch.
            recordExists = (Convert.ToInt32(val) > 0)


            ' A row with all four values blank means no allocation: an existing record is deleted
            ' and a missing one stays absent.
            If (row.IsNull("SSA") AndAlso row.IsNull("PartB") AndAlso row.IsNull("GenRev") AndAlso row.IsNull("Other")) Then
                If recordExists Then
                    GarvadorApp.DataClient.ExecuteNonQuery("delete from [Florida Hours Allocation] where UserID = " & CInt(row("UserID")).ToString)
                End If
            Else

                ' Do the update
                saveCmd = GarvadorApp.DataClient.NewCommand(Nothing)
                saveCmd.CommandType = CommandType.Text

                ' Example: a user with SSA 50, Other 50 and no record yet gets an insert; the same
                ' values with an existing record give an update keyed on UserID.
                If (Not recordExists) Then
                    saveCmd.CommandText = "insert into [Florida Hours Allocation] (SSA, PartB, GenRev, Other, UserID) VALUES (@SSA, @PartB, @GenRev, @Other, @UserID)"
                Else
                    saveCmd.CommandText = "update [Florida Hours Allocation] set SSA = @SSA, PartB = @PartB, GenRev = @GenRev, Other = @Other where UserID = @UserID"
                End If

                param = GarvadorApp.DataClient.NewParameter("@SSA", Data.DbType.Double, 0, "SSA")
                ' Blank cells hold DBNull, so blank columns are stored as null.
                param.Value = row("SSA")
                saveCmd.Parameters.Add(param)

                param = GarvadorApp.DataClient.NewParameter("@PartB", Data.DbType.Double, 0, "PartB")
                param.Value = row("PartB")
                saveCmd.Parameters.Add(param)

                param = GarvadorApp.DataClient.NewParameter("@GenRev", Data.DbType.Double, 0, "GenRev")
                param.Value = row("GenRev")
                saveCmd.Parameters.Add(param)

                param = GarvadorApp.DataClient.NewParameter("@Other", Data.DbType.Double, 0, "Other")
                param.Value = row("Other")
                saveCmd.Parameters.Add(param)

                param = GarvadorApp.DataClient.NewParameter("@UserID", Data.DbType.Int32, 0, "UserID")
                param.Value = row("UserID")
                saveCmd.Parameters.Add(param)

                Try
                    GarvadorApp.DataClient.ExecuteNonQuery(saveCmd)
                Finally
                    ' The command is disposed even if the statement throws.
                    saveCmd.Dispose()
                End Try
            End If

        Next

        ' After writing, the table is marked unchanged and reassigned to the grid.
        m_dsData.AcceptChanges()
        dgvData.DataSource = m_dsData.Tables(0)
    End Sub

    Private Sub dgvData_ValidateRow(sender As Object, e As ValidateRowEventArgs) Handles dgvData.ValidateRow
        If (e.Row IsNot Nothing) Then

            ' Values are checked for sign as Double and summed as Decimal.
            Dim total As Decimal = 0
            If (Not IsDBNull(e.Row("SSA"))) Then
                If (Convert.ToDouble(e.Row("SSA")) < 0) Then
                    e.IsValid = False
                Else
                    total += Convert.ToDecimal(e.Row("SSA"))
                End If
            End If

            If (Not IsDBNull(e.Row("PartB"))) Then
                If (Convert.ToDouble(e.Row("PartB")) < 0) Then
                    e.IsValid = False
                Else
                    total += Convert.ToDecimal(e.Row("PartB"))
                End If
            End If

            If (Not IsDBNull(e.Row("GenRev"))) Then
                If (Convert.ToDouble(e.Row("GenRev")) < 0) Then
                    e.IsValid = False
                Else
                    total += Convert.ToDecimal(e.Row("GenRev"))
                End If
            End If

            If (Not IsDBNull(e.Row("Other"))) Then
                If (Convert.ToDouble(e.Row("Other")) < 0) Then
                    e.IsValid = False
                Else
                    total += Convert.ToDecimal(e.Row("Other"))
                End If
            End If

            ' Negatives are reported first and the sum check is skipped. Example: 40 and 60 total
            ' 100 and pass; 30 and 30 total 60 and fail; all blank totals 0 and passes, which
            ' matches the delete case in the save handler.
            If (Not e.IsValid) Then
                MessageBox.Show(Me, "Values for the Hours Allocation must be positive.", "Invalid Hours Allocation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            ElseIf (total <> 100 AndAlso total <> 0) Then
                e.IsValid = False
                MessageBox.Show(Me, "The sum of the Hours Allocation for each Staff member must be 100%.", "Invalid Hours Allocation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        End If
    End Sub

End Class
