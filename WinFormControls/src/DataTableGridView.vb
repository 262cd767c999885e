Imports System
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.Management
Imports fenvibex.DB
Imports fenvibex.DataStructures

Public Class DataTableGridView

  Inherits System.Windows.Forms.UserControl


#Region "Events"
  ''' <summary>
  ''' IsValid starts True. A ValidateRow handler sets it False to block committing the row.
  ''' </summary>
  Public Class ValidateRowEventArgs
        Inherits EventArgs
        Public Row As DataRowView
        Public RowIndex As Integer
        Public IsValid As Boolean = True

        Public Sub New(ByVal _Row As DataRowView, ByVal index As Integer)
            Row = _Row
            RowIndex = index
        End Sub
    End Class
#End Region

#Region "Events"
  'Events for the Row Objects
  Public Shadows Event CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    Public Shadows Event CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    Public Shadows Event CellMouseMove(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
    Public Shadows Event CellMouseLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    Public Event ButtonCellClicked(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    ''' <summary>
    ''' Handlers change e.NewObject to supply or suppress the row to add.
    ''' </summary>
    Public Event InitializeNewObject(ByVal sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs)
    Public Event BeforeDelete(ByVal sender As Object, ByRef e As DataGridViewRowCancelEventArgs)
    Public Event ValidateRow(ByVal sender As Object, ByVal e As ValidateRowEventArgs)
    'RowIndex = original index of row when currentDataChanged is raised
    Public Event CurrentDataChanged(ByVal sender As Object, ByVal RowIndex As Integer)
    Public Event ComboColumnItemNotInList(ByVal sender As Object, ByVal row As DataGridViewRow, ByVal col As DataGridViewColumn, ByVal newItemText As String)
    Public Event NeedsDataSourceRebound(ByVal sender As Object)
    Public Shadows Event DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs)
    Public Shadows Event CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
    Public Shadows Event CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
    Public Shadows Event SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Control Variables"

    'Form Object used to prompt the user to save data on closing
    Private m_Form As Form = Nothing

    'Our container and source for all data in the control
    Dim WithEvents m_BindingSource As BindingSource = Nothing

    Private m_InsideGrid As Boolean = False

    Private m_bAllowAdd As Boolean = False

#End Region

#Region "Public Interface"
  ''' <summary>
  ''' Create an instance of the data table grid
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    ' This is used to set some default initial values, back color, visible columns, etc...
    Me.dgv.BackgroundColor = SystemColors.Control
    Me.dgv.GridColor = Color.Gray 
    Me.dgv.AllowUserToOrderColumns = True
    Me.dgv.AllowUserToDeleteRows = True
    ' The inner grid's own new-row line stays off. This control keeps a blank DataRow in the table
    ' instead, switched by its AllowUserToAddRows property.
    Me.dgv.AllowUserToAddRows = False
    ' Columns are not generated from the table and must be added through AddColumn or Columns.
    Me.dgv.AutoGenerateColumns = False
    Me.dgv.MultiSelect = False
    Me.dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    Me.dgv.VirtualMode = False
    Me.dgv.ShowRowErrors = True
    Me.dgv.ShowCellErrors = True
    Me.dgv.ReadOnly = False
    Me.dgv.RowsDefaultCellStyle.BackColor = SystemColors.Window
    ' Both row styles are the same color, so alternating rows are not shaded.
    Me.dgv.AlternatingRowsDefaultCellStyle.BackColor = SystemColors.Window
  End Sub

  <System.ComponentModel.Category("Behavior")> _
<System.ComponentModel.Browsable(True)> _
Public Property [ReadOnly]() As Boolean
      Set(ByVal value As Boolean)
        Me.dgv.ReadOnly = value
      End Set
      Get
        Return Me.dgv.ReadOnly
      End Get
    End Property

#Region "Properties"

    <System.ComponentModel.Browsable(False)> _
    Public Property FirstDisplayedScrollingRowIndex() As Integer
      Set(ByVal value As Integer)
        ' Values out of range are ignored, not passed on to the grid.
        If (value >= 0) AndAlso (value < Me.dgv.Rows.Count) Then
          Me.dgv.FirstDisplayedScrollingRowIndex = value
        End If
      End Set
      Get
        Return Me.dgv.FirstDisplayedScrollingRowIndex
      End Get
    End Property

  Public Overrides Property Font() As Font
    Set(ByVal style As Font)
      MyBase.Font = style
      Me.dgv.Font = style
    End Set
    Get
      Return MyBase.Font
    End Get
  End Property

  Public Property DefaultCellStyle() As DataGridViewCellStyle
    Set(ByVal style As DataGridViewCellStyle)
      Me.dgv.DefaultCellStyle = style
    End Set
    Get
      Return Me.dgv.DefaultCellStyle
    End Get
  End Property

  Public ReadOnly Property Rows() As DataGridViewRowCollection
    Get
      Return Me.dgv.Rows
    End Get
  End Property

  Public Property RowHeight() As Integer
    Set(ByVal height As Integer)
      Me.dgv.RowTemplate.Height = height
    End Set
    Get
      Return Me.dgv.RowTemplate.Height
    End Get
  End Property

  Public Property AutoSizeRowsMode() As DataGridViewAutoSizeRowsMode
    Set(ByVal mode As DataGridViewAutoSizeRowsMode)
      Me.dgv.AutoSizeRowsMode = mode
    End Set
    Get
      Return Me.dgv.AutoSizeRowsMode
    End Get
  End Property


  Public Property AutoSizeColumnsMode() As DataGridViewAutoSizeColumnsMode
    Set(ByVal mode As DataGridViewAutoSizeColumnsMode)
      Me.dgv.AutoSizeColumnsMode = mode
    End Set
    Get
      Return Me.dgv.AutoSizeColumnsMode
    End Get
  End Property

  Public ReadOnly Property SelectedRows() As DataGridViewSelectedRowCollection
    Get
      Return Me.dgv.SelectedRows
    End Get
  End Property

  Public Property EditMode() As DataGridViewEditMode
    Set(ByVal mode As DataGridViewEditMode)
      Me.dgv.EditMode = mode
    End Set
    Get
      Return Me.dgv.EditMode
    End Get
  End Property

  Public Property AllowUserToDeleteRows() As Boolean
    Set(ByVal value As Boolean)
      Me.dgv.AllowUserToDeleteRows = value
    End Set
    Get
      Return Me.dgv.AllowUserToDeleteRows
    End Get
  End Property

  Public ReadOnly Property Columns() As DataGridViewColumnCollection
    Get
      Return Me.dgv.Columns()
    End Get
  End Property

  Public Property SelectionMode() As DataGridViewSelectionMode
    Set(ByVal value As DataGridViewSelectionMode)
      Me.dgv.SelectionMode = value
    End Set
    Get
      Return Me.dgv.SelectionMode
    End Get
  End Property

  Public Property RowHeadersVisible() As Boolean
    Set(ByVal value As Boolean)
      Me.dgv.RowHeadersVisible = value
    End Set
    Get
      Return Me.dgv.RowHeadersVisible
    End Get
  End Property

  Public Property ColumnHeadersDefaultCellStyle() As DataGridViewCellStyle
    Set(ByVal value As DataGridViewCellStyle)
      Me.dgv.ColumnHeadersDefaultCellStyle = value
    End Set
    Get
      Return Me.dgv.ColumnHeadersDefaultCellStyle
    End Get
  End Property

  Public Property ColumnHeadersVisible() As Boolean
    Set(ByVal value As Boolean)
      Me.dgv.ColumnHeadersVisible = value
    End Set
    Get
      Return Me.dgv.ColumnHeadersVisible
    End Get
  End Property

  ''' <summary>
  ''' This is stored here, not passed to the inner grid.
  ''' </summary>
  Public Property AllowUserToAddRows() As Boolean
    Set(ByVal value As Boolean)
      m_bAllowAdd = value
    End Set
    Get
      Return m_bAllowAdd
    End Get
  End Property

  Default Public ReadOnly Property Column(ByVal index As Integer) As DataGridViewColumn
    Get
      Return Me.dgv.Columns(index)
    End Get
  End Property

  Default Public ReadOnly Property Column(ByVal name As String) As DataGridViewColumn
    Get
      Return Me.dgv.Columns(name)
    End Get
  End Property


  <System.ComponentModel.Browsable(False)> _
  Public Shadows ReadOnly Property Item(ByVal colIndex As Integer, ByVal rowIndex As Integer) As DataGridViewCell
    Get
      Return Me.dgv.Item(colIndex, rowIndex)
    End Get
  End Property

  ''' <summary>
  ''' AcceptChanges makes every incoming row Unchanged, so later only rows added through this
  ''' control are in the Added state. Delete relies on that to skip its prompt, and Form_Closing
  ''' relies on it to purge rows.
  ''' </summary>
  Public Property DataSource() As DataTable
    Set(ByVal value As DataTable)
      ' Set AllowUserToAddRows before DataSource, or no blank row is added at bind time.
      If (value IsNot Nothing) Then
        value.AcceptChanges()
      End If
      If m_BindingSource IsNot Nothing Then
        m_BindingSource.Dispose()
      End If
      m_BindingSource = New BindingSource()
      m_RowLeft = -1
      m_HeldRow = -1
      m_BindingSource.DataSource = value
      ' A blank row is appended only if no live row already matches a freshly initialized new row,
      ' so rebinding the same table does not stack blank rows.
      If (Me.AllowUserToAddRows) Then       ' if implementing add capability
        If (value IsNot Nothing) Then       ' if we have a table
          Dim addRow As Boolean = True
          Dim row As DataRow
          For Each row In value.Rows        ' check for newRow value 
            If (RowEqualsUnchangedNewRow(row)) Then       ' if the row value agrees with an unchanged newRow value
              addRow = False                              ' do not add another
              Exit For
            End If
          Next
          If (addRow) Then
            OnNeedNewObject(False)
          End If
        End If
      End If
      ' The grid is bound last, after any blank row is already in the table.
      Me.dgv.DataSource = m_BindingSource

    End Set
    Get
      If (m_BindingSource IsNot Nothing) Then
        Return DirectCast(m_BindingSource.DataSource, DataTable)
      Else
        Return Nothing
      End If
    End Get
  End Property

  ReadOnly Property BindingSource() As BindingSource
    Get
      Return m_BindingSource
    End Get
  End Property


#End Region
#End Region

#Region "Private Methods"


  Private Sub HandleComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    ' A selection in the last row's combo starts a new entry, so another blank row is appended to
    ' keep one free. Index 0 does not count as a selection.
    If (Me.dgv.CurrentRow.Index = Me.BindingSource.Count - 1) Then    ' if combo is in the final row
      If (sender.SelectedIndex > 0) Then                                ' if a value has been selected
        OnNeedNewObject(False)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Each call builds a new row through NewObject, so InitializeNewObject fires once for every row
  ''' checked. Deleted rows are skipped because their current values cannot be read.
  ''' </summary>
  Private Function RowEqualsUnchangedNewRow(ByRef row As DataRow) As Boolean
    If (row.RowState = DataRowState.Deleted) Then      ' if the row is deleted
      Return False                               ' do not add a 'NewRow'
    End If
    Dim result As Boolean = True
    Dim NewRow As DataRow = DirectCast(NewObject.NewObject, DataRow)
    If NewRow Is Nothing Then
      Return False
    End If
    ' DataTable does not override Equals, so this is a reference check for the same table
    ' instance.
    result = NewRow.Table.Equals(row.Table)            ' if row and newRow already have identical table,
    If result Then
      For Each col As DataColumn In row.Table.Columns
        ' Values are compared with Equals. DBNull matches DBNull, so unset columns count as equal.
        If (Not (row(col).Equals(NewRow(col.ColumnName)))) Then
          result = False
          Exit For
        End If
      Next
    End If
    Return result
  End Function

  ''' <summary>
  ''' NewRow gives a detached row with the table's schema and defaults. The handler may fill it in
  ''' or replace it, and setting NewObject to Nothing suppresses the add.
  ''' </summary>
  Private Function NewObject() As AddingNewEventArgs
    Dim e As New AddingNewEventArgs(Me.DataSource.NewRow)
    RaiseEvent InitializeNewObject(Me, e)
    Return e
  End Function

  Private Sub OnNeedNewObject(ByVal focusNewRow As Boolean)
    Dim e As AddingNewEventArgs = NewObject()
    If (e.NewObject IsNot Nothing) Then
      Me.Add(DirectCast(e.NewObject, DataRow), focusNewRow)
    End If
  End Sub

  Private Sub dgv_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellClick
    If (e.RowIndex >= 0) And (e.ColumnIndex >= 0) Then
      If TypeOf Me.dgv.Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then
        RaiseEvent ButtonCellClicked(Me, e)
      End If
    End If
  End Sub

  Private Sub dgv_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
    RaiseEvent CellDoubleClick(sender, e)
  End Sub

  Private Sub Cell_Leave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellLeave
    Dim cbo As ComboBox
    ' SelectedItem is Nothing with non-empty text when typed text matches no list item. The host
    ' may add that text to the list.
    If (Me.dgv(e.ColumnIndex, e.RowIndex).IsInEditMode AndAlso Me.dgv.EditingControl IsNot Nothing) Then
      If TypeOf (Me.dgv.EditingControl) Is ComboBox Then
        cbo = CType(Me.dgv.EditingControl, ComboBox)
        If (cbo.SelectedItem Is Nothing) AndAlso (cbo.Text <> String.Empty) Then
          RaiseEvent ComboColumnItemNotInList(Me, Me.dgv.Rows(e.RowIndex), Me.dgv.Columns(e.ColumnIndex), cbo.Text)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Clears what DataError set on the cell once a value passes. RowValidated clears the row's error
  ''' text in the same way.
  ''' </summary>
  Private Sub dgv_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellValidated
    Dim cell As DataGridViewCell = Me.dgv(e.ColumnIndex, e.RowIndex)
    cell.ErrorText = String.Empty
    cell.Style.ForeColor = Color.Black
  End Sub

  ''' <summary>
  ''' The handler is attached each time a combo editor is shown.
  ''' </summary>
  Private Sub dgv_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dgv.EditingControlShowing
    If TypeOf e.Control Is ComboBox Then      ' if a combo column has been clicked
      AddHandler DirectCast(e.Control, ComboBox).SelectedIndexChanged, AddressOf HandleComboSelectedIndexChanged
    End If
  End Sub

  ''' <summary>
  ''' Errors on Added rows are left alone, since these are the blank or just-added rows.
  ''' </summary>
  Private Sub dgv_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles dgv.DataError
    If StoreParsedValue(Me.dgv, e) Then Exit Sub
    If (e.ColumnIndex >= 0) And (e.RowIndex >= 0) Then         ' if we have column and row indexes
      If (Me.dgv.Rows(e.RowIndex).DataBoundItem Is Nothing OrElse TryCast(Me.dgv.Rows(e.RowIndex).DataBoundItem.Row, DataRow).RowState <> DataRowState.Added) Then       ' and if we did not just attempt to add a row
        Dim cell As DataGridViewCell = Me.dgv(e.ColumnIndex, e.RowIndex)                                ' get the cell
        ' The message box appears only on the first error for a cell. While the cell still has
        ' error text, later errors just update the text, so the user is not shown a box over and
        ' over.
        If ((Not e.Exception Is Nothing) AndAlso cell.ErrorText = String.Empty) Then   ' if a serious, otherwise unhandled exception
          Me.dgv.Rows(e.RowIndex).ErrorText = e.Exception.Message    ' set the error text on the associated row and cell
          cell.ErrorText = e.Exception.Message
          cell.Style.ForeColor = Color.Red
          System.Windows.Forms.MessageBox.Show(Me.ParentForm, cell.ErrorText, _
                                                "Data Input Error", _
                                                 MessageBoxButtons.OK, _
                                                 MessageBoxIcon.Warning)
          e.ThrowException = False
          Exit Sub
        End If
        If Not e.Exception Is Nothing Then
          Me.dgv.Rows(e.RowIndex).ErrorText = e.Exception.Message
          cell.ErrorText = e.Exception.Message
        End If
      End If
    End If
  End Sub

  Private Sub dgv_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles dgv.Enter
    m_InsideGrid = True
  End Sub

  Private Sub dgv_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles dgv.Leave
    m_InsideGrid = False
  End Sub

  Private Sub dgv_RowValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.RowValidated
    Me.dgv.Rows(e.RowIndex).ErrorText = String.Empty			' if the row passed validation; clear row's error text
  End Sub

  ''' <summary>
  ''' The host may cancel through BeforeDelete. Otherwise the grid's own removal is cancelled and
  ''' routed through Delete, so the prompt, CurrentDataChanged and blank-row upkeep all apply.
  ''' </summary>
  Private Sub dgv_UserDeletingRow(ByVal sender As Object, ByVal e As DataGridViewRowCancelEventArgs) Handles dgv.UserDeletingRow
    RaiseEvent BeforeDelete(Me, e)                          ' possibly notify the user; check consistency; etc...
    If Not e.Cancel Then
      e.Cancel = True                                       ' prevent direct grid deletion; use delete method instead  

      Delete(TryCast(Me.BindingSource.Item(Me.dgv.Rows.IndexOf(e.Row)), DataRowView))

    End If
  End Sub

  ''' <summary>
  ''' Mono's grid deletes the selected rows on the Delete key without raising UserDeletingRow, so
  ''' the key is taken here and the current row goes through the same handler.
  ''' </summary>
  Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
    If keyData = Keys.Delete AndAlso Me.dgv.Focused AndAlso Me.dgv.AllowUserToDeleteRows AndAlso Me.dgv.CurrentRow IsNot Nothing Then
      dgv_UserDeletingRow(Me.dgv, New DataGridViewRowCancelEventArgs(Me.dgv.CurrentRow))
      Return True
    End If
    Return MyBase.ProcessCmdKey(msg, keyData)
  End Function

  Private Sub dgv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.DoubleClick
    Me.OnDoubleClick(e)
  End Sub

  Private Sub dgv_RowHeightInfoNeeded(ByVal sender As Object, ByVal e As DataGridViewRowHeightInfoNeededEventArgs) Handles dgv.RowHeightInfoNeeded
    ' Forces every row to the template height whenever that height is positive.
    If Me.dgv.RowTemplate IsNot Nothing AndAlso (Not Me.dgv.RowTemplate.Height <= 0) AndAlso (e.Height <> Me.dgv.RowTemplate.Height) Then
      e.Height = Me.dgv.RowTemplate.Height
    End If
  End Sub

  Public Sub AutoResizeColumns()
    Me.dgv.AutoResizeColumns()
  End Sub

  Public Sub AutoResizeRows()
    Me.dgv.AutoResizeRows()
  End Sub


  Public Sub UpdateRowHeightInfo()
    If (Me.dgv.Rows.Count > 0) Then
      ' Recomputes heights from row 0 through the last row.
      Me.dgv.UpdateRowHeightInfo(0, True)
    End If
  End Sub

  ''' <summary>
  ''' Combo columns get a flat style and autocomplete, and text columns wrap. Returns the index of
  ''' the new column.
  ''' </summary>
  Public Function AddColumn(ByVal col As DataGridViewColumn) As Integer
    If TypeOf col Is DataGridViewComboBoxColumn Then
      Dim combo As DataGridViewComboBoxColumn = CType(col, DataGridViewComboBoxColumn)
      combo.FlatStyle = FlatStyle.Flat
      combo.AutoComplete = True
    ElseIf TypeOf col Is DataGridViewTextBoxColumn Then
      Dim textColumn As DataGridViewTextBoxColumn = CType(col, DataGridViewTextBoxColumn)
      textColumn.DefaultCellStyle.WrapMode = DataGridViewTriState.True
    End If
    Return Me.dgv.Columns.Add(col)
  End Function

  ''' <summary>
  ''' Does nothing until DataSource is set. Position is taken from the row's place in the grid's view.
  ''' </summary>
  Public Sub Add(ByVal dbObj As DataRow, Optional ByVal focusNewRow As Boolean = False)
    If Not Me.BindingSource Is Nothing Then
      Me.DataSource.Rows.Add(dbObj)
      If focusNewRow Then
        Dim rowIndex As Integer = -1
        For i As Integer = 0 To Me.BindingSource.Count - 1
          Dim view As DataRowView = TryCast(Me.BindingSource.Item(i), DataRowView)
          If view IsNot Nothing AndAlso view.Row Is dbObj Then
            rowIndex = i
            Exit For
          End If
        Next
        Me.BindingSource.Position = rowIndex
        dgv.Focus()
      End If
    End If
  End Sub

  ' Expose a method that deletes the specified row in the grid
  Public Sub DeleteCurrent()
    ' If there is no current row, Delete returns without doing anything.
    Delete(TryCast(m_BindingSource.Current, DataRowView))
  End Sub

  Public Sub EndEdit()
    Me.dgv.EndEdit()
  End Sub

#End Region

#Region "Private Methods"

  ' Deletes the current row in the grid and moves the grid selection
  Private Sub Delete(ByRef DbObject As DataRowView)
    If DbObject Is Nothing Then Exit Sub
    ' Prompt the user when deleting a non-new row
    Dim res As System.Windows.Forms.DialogResult = DialogResult.Yes

    ' New rows are removed without asking. Any row that came from the source, changed or not,
    ' needs confirmation, and No is the default button.
    If (Not DbObject.Row.RowState = DataRowState.Added) Or (DbObject.Row.RowState = DataRowState.Modified) Then
      res = MessageBox.Show(Me.ParentForm, _
                             "Are you sure you wish to delete the current record?", _
                             "Delete Record", _
                              MessageBoxButtons.YesNo, _
                              MessageBoxIcon.Question, _
                              MessageBoxDefaultButton.Button2)
    End If

    If res = DialogResult.Yes Then		' if OK to delete

      ' The state is read before Delete, because an Added row becomes Detached once deleted.
      Dim newRow As Boolean = (DbObject.Row.RowState = DataRowState.Added)

      ' The index is taken before Delete, because the default view drops deleted rows and IndexOf
      ' would no longer find it.
      Dim index As Integer = Me.BindingSource.IndexOf(DbObject)

      ' On an Added row this removes it from the table. Other rows are only marked Deleted until
      ' changes are accepted.
      DbObject.Row.Delete()

      ' Raise the current data changed event
      RaiseEvent CurrentDataChanged(Me, index)


      If Me.AllowUserToAddRows Then
        ' Deleting the blank or unsaved row brings in a replacement and focuses it, so a ready row
        ' always remains.
        If newRow Then
          OnNeedNewObject(True)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Rows are collected first and removed afterwards, since removing rows while enumerating Rows
  ''' breaks the enumeration. Every Added row goes, including unsaved entries as well as the blank
  ''' row. The close itself is never cancelled.
  ''' </summary>
  Private Sub Form_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
    ' If we are adding new rows, remove any leftover in our list
    Dim Purge As New ArrayList()

    If (Not DataSource Is Nothing) Then
      For Each row As DataRow In DataSource.Rows
        If (Not row Is Nothing) Then
          If row.RowState = DataRowState.Added Then
            Purge.Add(row)
          End If
        End If
      Next row

      For Each row As DataRow In Purge
        DataSource.Rows.Remove(row)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Hooks FormClosing on the hosting form once. The walk climbs ParentForm/Parent until it reaches
  ''' a Form or runs out.
  ''' </summary>
  Private Sub DataTableGridView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Add a save on close if dirty prompt event
    If m_Form Is Nothing Then
      Dim ctrl As Object = MyBase.ParentForm
      Do Until (IsNothing(ctrl)) Or TypeOf ctrl Is Form
        If TypeOf ctrl Is ContainerControl Then
          ctrl = CType(ctrl, ContainerControl).ParentForm
        ElseIf TypeOf ctrl Is Control Then
          ctrl = CType(ctrl, Control).Parent
        End If
      Loop
      If Not IsNothing(ctrl) Then
        m_Form = CType(ctrl, Form)
        AddHandler m_Form.FormClosing, AddressOf Form_Closing
      End If
    End If
  End Sub


  ''' <summary>
  ''' Only an in-place edit of the current item counts. EndEdit pushes the pending cell value into
  ''' the row before its state is read.
  ''' </summary>
  Private Sub BindingSource_ListChanged(ByVal sender As Object, _
                                          ByVal e As ListChangedEventArgs) Handles m_BindingSource.ListChanged
    ' If the change notification is for a row Item Changed that matches
    ' the current row index (indicating an edit has taken place),
    ' notify the current item change event handler.
    If (e.ListChangedType = ListChangedType.ItemChanged) _
            And (e.NewIndex = e.OldIndex) _
            And (e.NewIndex > -1) _
            And (e.NewIndex = Me.BindingSource.Position) Then

      ' ensure the changes are immediately propagated to the data tier, but not again from within
      ' the commit this EndEdit makes (Mono's grid does not guard against it and recurses)
      If Not m_bEndingEdit Then
        m_bEndingEdit = True
        Try
          Me.dgv.EndEdit()
        Finally
          m_bEndingEdit = False
        End Try
      End If
      Dim curRow As DataRowView = TryCast(Me.BindingSource.Item(e.NewIndex), DataRowView)

      If (Not curRow Is Nothing) Then

        ' Rows that are Unchanged after an edit raise nothing.
        If curRow.Row.RowState = DataRowState.Modified _
            Or curRow.Row.RowState = DataRowState.Added Then

          ' A change not yet through the row check waits for it (see dgv_RowEnter).
          If m_bRowValidating Then
            m_HeldRow = -1
            RaiseEvent CurrentDataChanged(Me, e.NewIndex)
          Else
            m_HeldRow = e.NewIndex
          End If

        End If

      End If
    End If
  End Sub

  ''' <summary>
  ''' Indexes outside the binding list are ignored. Only dirty rows reach ValidateRow, and a False
  ''' result keeps the user on the row uncommitted.
  ''' </summary>
  Private Sub dgv_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgv.RowValidating
    m_bRowValidating = True
    CheckRow(e)
  End Sub

  ''' <summary>
  ''' A row counts as changed while the grid holds it dirty, while its values are proposed but not
  ''' committed, or while its committed change waits for this check.
  ''' </summary>
  Private Sub CheckRow(ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
    'Validate the current row
    If e.RowIndex >= Me.BindingSource.Count OrElse e.RowIndex < 0 Then Exit Sub
    Dim curRow As DataRowView = TryCast(Me.BindingSource.Item(e.RowIndex), DataRowView)
    If (Not curRow Is Nothing) Then
      If Me.dgv.IsCurrentRowDirty OrElse curRow.Row.HasVersion(DataRowVersion.Proposed) OrElse e.RowIndex = m_HeldRow Then

        Dim args As New ValidateRowEventArgs(curRow, e.RowIndex)

        RaiseEvent ValidateRow(Me, args)
        If Not args.IsValid Then
          e.Cancel = True		' set cancel so that the edited record will not be committed
        End If
      End If
    End If
  End Sub

  ' Mono's grid raises RowLeave on every move of the current cell, within a row as well, and never
  ' RowValidating; it commits the row edit as the position moves, before RowEnter. The row left
  ' waits here for the next RowEnter and a change committed meanwhile is held: when another row was
  ' entered and no RowValidating has checked it, the row check runs then; the held change is handed
  ' on once the row passes, and a refused row is made current again.
  Private m_RowLeft As Integer = -1
  Private m_HeldRow As Integer = -1
  Private m_bRowValidating As Boolean = False
  Private m_bCheckingRow As Boolean = False
  Private m_bEndingEdit As Boolean = False

  Private Sub dgv_RowLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.RowLeave
    If m_bCheckingRow Then Exit Sub
    m_bRowValidating = False
    m_RowLeft = e.RowIndex
  End Sub

  Private Sub dgv_RowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.RowEnter
    If m_bCheckingRow Then Exit Sub
    Dim left As Integer = m_RowLeft
    m_RowLeft = -1
    If left < 0 OrElse left = e.RowIndex Then Exit Sub
    If m_bRowValidating OrElse RowIsValid(left) Then
      ' Handed on once the grid has finished moving, as a handler may rebind the grid.
      Dim row As Integer = m_HeldRow
      m_HeldRow = -1
      If row > -1 Then Me.BeginInvoke(New MethodInvoker(Sub() RaiseEvent CurrentDataChanged(Me, row)))
    Else
      Me.BeginInvoke(New MethodInvoker(Sub() ReturnToRow(left)))
    End If
  End Sub

  ''' <summary>
  ''' Makes a refused row current again, as when RowValidating is cancelled, once the grid has
  ''' finished its move.
  ''' </summary>
  Private Sub ReturnToRow(ByVal rowIndex As Integer)
    If rowIndex >= Me.dgv.Rows.Count Then Exit Sub
    m_bCheckingRow = True
    Try
      Me.dgv.CurrentCell = Me.dgv(Math.Max(Me.dgv.CurrentCellAddress.X, 0), rowIndex)
    Finally
      m_bCheckingRow = False
    End Try
  End Sub

  ''' <summary>
  ''' When the focus leaves the grid, the grid checks the current row in RowValidating and commits it
  ''' before it raises Validating. Where it did not, both are done here, and a refused row keeps the
  ''' focus.
  ''' </summary>
  Private Sub dgv_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles dgv.Validating
    m_RowLeft = -1
    If Not m_bRowValidating AndAlso Me.dgv.CurrentCellAddress.Y > -1 Then
      If Not RowIsValid(Me.dgv.CurrentCellAddress.Y) Then
        e.Cancel = True
        Exit Sub
      End If
      m_bRowValidating = True
      Me.BindingSource.EndEdit()
    End If
    m_bRowValidating = False
    RaiseHeldChange()
  End Sub

  Private Function RowIsValid(ByVal rowIndex As Integer) As Boolean
    Dim e As New DataGridViewCellCancelEventArgs(Me.dgv.CurrentCellAddress.X, rowIndex)
    m_bCheckingRow = True
    Try
      CheckRow(e)
    Finally
      m_bCheckingRow = False
    End Try
    Return Not e.Cancel
  End Function

  Private Sub RaiseHeldChange()
    Dim row As Integer = m_HeldRow
    m_HeldRow = -1
    If row > -1 Then RaiseEvent CurrentDataChanged(Me, row)
  End Sub

  Private Sub dgv_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellEnter
    RaiseEvent CellEnter(sender, e)
  End Sub

  Private Sub dgv_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgv.DataBindingComplete
    RaiseEvent DataBindingComplete(sender, e)
  End Sub

  Private Sub dgv_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
    RaiseEvent CellFormatting(sender, e)
  End Sub

  Private Sub dgv_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgv.CellPainting
    RaiseEvent CellPainting(sender, e)
  End Sub

  Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.SelectionChanged
    RaiseEvent SelectionChanged(sender, e)
  End Sub

  Private Sub dgv_CellMouseMove(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgv.CellMouseMove
    RaiseEvent CellMouseMove(sender, e)
  End Sub

  Private Sub dgv_CellMouseLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellMouseLeave
    RaiseEvent CellMouseLeave(sender, e)
  End Sub

#End Region

End Class
