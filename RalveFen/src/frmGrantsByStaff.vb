' Lets a user pick an active staff member and edit, in a grid, which grant codes that person is
' linked to, saving each edit straight to the junction table. On load the staff list and the grant
' column are built before the grid is bound, and the staff choice then drives rebinding through
' SelectedUserID. Grid edits land in m_dsData, and the change handler compares that table with the
' stored rows, inserting and deleting to match before rebinding.
Imports GARVADOR.Core
Imports GARVADOR.WindowsForms
Imports WinFormControls
Imports System.ComponentModel
Imports fenvibex.DataTools

Public Class frmGrantsByStaff
    Inherits GARVADORForm

#Region " Member Variables "
    ''' <summary>
    ''' Holds the grid's source table for the selected staff member; it is replaced on each bind
    ''' with a user and set to Nothing when the id is 0.
    ''' </summary>
    Private m_dsData As DataSet
#End Region

#Region " Properties "
    ''' <summary>
    ''' Returns 0 when nothing is chosen, which BindForm and the save handler treat as no staff
    ''' member.
    ''' </summary>
    Private ReadOnly Property SelectedUserID As Integer
        Get
            Dim output As Integer = 0

            If acStaff.SelectedItem IsNot Nothing Then
                output = DirectCast(acStaff.SelectedItem, cComboBoxItem).Value
            End If

            Return output
        End Get
    End Property
#End Region

    Public Sub New(ByRef _App As cApp)
        MyBase.New(_App, My.Resources.ManagerIcon)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub FillStaff()
        Dim sSql As String

        ' Builds each staff name as last name, comma, first name, trimmed, from active users only;
        ' null handling comes from IsNullCheck.
        sSql = "SELECT UserID, LTrim(RTrim(" & GarvadorApp.DataClient.IsNullCheck("[LastName] + "", """, """""") & " + " & GarvadorApp.DataClient.IsNullCheck("[Firstname]", """""") & ")) AS StaffName From [Database Users]" & _
            " Where Active = True ORDER BY " & GarvadorApp.DataClient.IsNullCheck("LastName", "FirstName")

        ' The combo is filled with a leading prompt entry, and the next line selects the first
        ' entry, so no staff member is chosen when the form opens.
        acStaff.Fill(GarvadorApp.DataClient, sSql, True, 0, ">>> Please Select")
        acStaff.SelectedIndex = 0
    End Sub

    Private Sub BindForm(Optional ByVal userId As Integer = 0)

        ' A 0 id clears the grid and drops the dataset, so there is no table left to save from.
        If userId = 0 Then
            If m_dsData IsNot Nothing Then
                m_dsData.Dispose()
                m_dsData = Nothing
            End If

            dgvData.DataSource = Nothing
        Else
            ' userId is an Integer, so the concatenated filter stays numeric; rows are sorted by
            ' grant name although only GrantID is read.
            Dim sSql As String = "SELECT sg.GrantID From [Staff-Grant Codes Junction] sg" &
                " inner join [Grant Codes] gc on (sg.GrantID = gc.GrantID)" &
                " Where sg.UserID = " & userId.ToString() & " ORDER BY gc.GrantName"

            Dim daData As IDbDataAdapter = GarvadorApp.DataClient.DataAdapter(sSql)
            m_dsData = New DataSet
            daData.Fill(m_dsData)

            ' The grid holds only GrantID values; the combo column from BuildGrid shows each id as
            ' its grant name.
            dgvData.DataSource = m_dsData.Tables(0)
        End If

    End Sub

    Private Sub BuildGrid()
        dgvData.Columns.Clear()

        Dim dvcGrants As New DataGridViewComboBoxColumn
        dvcGrants.HeaderText = "Grants"
        dvcGrants.DataPropertyName = "GrantID"
        dvcGrants.Name = "GrantID"
        dvcGrants.DisplayMember = "Display"
        dvcGrants.ValueMember = "Value"
        ' Only active grants that have a name become choices in each cell.
        Dim sSQL As String = "SELECT GrantID, GrantName FROM [Grant Codes]" & _
                             " where GrantName is not null And Active = True ORDER BY GrantName"
        dvcGrants.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, sSQL, "GrantID", "GrantName", True, "")
        dvcGrants.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' An emptied cell is written back as DBNull, which the save handler skips through its
        ' "GrantID is not Null" filter.
        dvcGrants.DefaultCellStyle.DataSourceNullValue = DBNull.Value
        dvcGrants.DefaultCellStyle.NullValue = ""

        dgvData.AddColumn(dvcGrants)

    End Sub

    Private Sub frmGrantsByStaff_FirstActivated() Handles MyBase.OnFirstActivated
        If dgvData.DataSource IsNot Nothing AndAlso dgvData.Rows.Count > 0 Then
            dgvData.Focus()
            ' Focuses the grid and selects the first cell of its last row.
            dgvData.Item(0, dgvData.Rows.Count - 1).Selected = True
        End If
    End Sub

    Private Sub frmGrantsByStaff_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Order matters: the staff list and the grid column must exist before BindForm attaches
        ' data.
        FillStaff()
        BuildGrid()

        BindForm()
    End Sub

    Private Sub acStaff_SelectedIndexChanged(sender As Object, e As EventArgs) Handles acStaff.SelectedIndexChanged
        BindForm(SelectedUserID)
    End Sub

    ''' <summary>
    ''' Syncs the junction table to the grid: for example, grid ids {3, 5} against stored ids {3, 7}
    ''' insert 5 and delete 7, leaving 3 alone.
    ''' </summary>
    Private Sub dgvData_CurrentDataChanged(sender As Object, RowIndex As Integer) Handles dgvData.CurrentDataChanged
        If SelectedUserID > 0 Then
            Dim daExisting As DataSet
            Dim daAdapter As IDbDataAdapter = GarvadorApp.DataClient.DataAdapter("select GrantID from [Staff-Grant Codes Junction] where UserID = " & SelectedUserID.ToString)
            daExisting = New DataSet
            daAdapter.Fill(daExisting)

            ' The inserts and deletes run inside one transaction, which is committed only if it is
            ' still open afterward.
            GarvadorApp.DataClient.BeginTransaction()

            For Each drGrant As DataRow In m_dsData.Tables(0).Select("GrantID is not Null")
                If daExisting.Tables(0).Select("GrantID = " & drGrant.Item("GrantID").ToString()).Length = 0 Then
                    GarvadorApp.DataClient.ExecuteNonQuery(String.Format("insert into [Staff-Grant Codes Junction] (UserID, GrantID) Values ({0:#0}, {1:#0})", SelectedUserID, drGrant.Item("GrantID").ToString()))
                End If
            Next

            For Each drGrant As DataRow In daExisting.Tables(0).Select("GrantID is not null")
                If m_dsData.Tables(0).Select("GrantID = " & drGrant.Item("GrantID").ToString()).Length = 0 Then
                    GarvadorApp.DataClient.ExecuteNonQuery(String.Format("delete from [Staff-Grant Codes Junction] where UserID = {0:#0} and GrantID = {1:#0}", SelectedUserID, drGrant.Item("GrantID").ToString()))
                End If
            Next

            If GarvadorApp.DataClient.TransactionIsOpen Then
                GarvadorApp.DataClient.CommitTransaction()
            End If

            ' Rebinding reloads the saved rows, so the grid matches the database in grant-name
            ' order.
            BindForm(SelectedUserID)
        End If
    End Sub
End Class
