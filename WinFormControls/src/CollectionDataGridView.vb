Imports System.ComponentModel
Imports fenvibex.DataTools

Public Class CollectionDataGridView

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.dgv.BackgroundColor = SystemColors.Control
        Me.dgv.GridColor = Color.Gray
        Me.dgv.RowsDefaultCellStyle.BackColor = Color.LightYellow 'alternating cell colors
        Me.dgv.AlternatingRowsDefaultCellStyle.BackColor = Color.White 'alternating cell colors

        Me.dgv.AllowUserToOrderColumns = True
        Me.dgv.AllowUserToDeleteRows = Me.m_bAllowDelete
        ' Field initializers have already run, so these copy the defaults. The grid's own add-row
        ' is only ever set here. The AllowUserToAddRows property of this control never turns it
        ' on; new records come through NeedNewObject instead.
        Me.dgv.AllowUserToAddRows = Me.m_bAllowAdd
        Me.dgv.AllowUserToResizeColumns = True
        Me.dgv.AllowUserToResizeRows = True
        Me.dgv.AutoGenerateColumns = False
        Me.dgv.MultiSelect = False
        Me.dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgv.VirtualMode = False
        Me.dgv.ShowRowErrors = True
        Me.dgv.ShowCellErrors = True
        Me.dgv.ReadOnly = False
    End Sub

#Region " Events"
    Public Class CancelEventArgs
        Inherits EventArgs

        Public DbObject As IDatabaseObject
        Public Cancel As Boolean = False
        Public Sub New(ByRef DbObj As IDatabaseObject)
            MyBase.New()
            Me.DbObject = DbObj
        End Sub
    End Class
    Public Class AddNewCancelEventArgs
        Inherits CancelEventArgs

        ''' <summary>
        ''' Read only when Cancel is True, in which case the object is reloaded.
        ''' </summary>
        Public ResetObject As Boolean = False
        Public Sub New(ByRef DbObj As IDatabaseObject)
            MyBase.New(DbObj)
        End Sub
    End Class
    Public Class CellCancelEventArgs
        Inherits CancelEventArgs

        ''' <summary>
        ''' -1 means no row or column applies.
        ''' </summary>
        Public RowIndex As Integer = -1
        Public ColIndex As Integer = -1
        Public Sub New(ByRef DbObj As IDatabaseObject, ByVal row As Integer, ByVal col As Integer)
            MyBase.New(DbObj)
            Me.RowIndex = row
            Me.ColIndex = col
        End Sub
    End Class

    Public Event ButtonCellClicked(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    ''' <summary>
    ''' The handler must set NewObject to an IDatabaseObject, otherwise the request throws.
    ''' </summary>
    Public Event NeedNewObject(ByVal sender As Object, ByRef e As AddingNewEventArgs)
    Public Event ValidateObject(ByVal sender As Object, ByVal e As ValidateObjectEventArgs)
    Public Event BeforeAddNew(ByVal sender As Object, ByVal e As AddNewCancelEventArgs)
    Public Event BeforeDelete(ByVal sender As Object, ByVal e As CancelEventArgs)
    Public Event BeforeUpdate(ByVal sender As Object, ByVal e As CancelEventArgs)
    Public Event AfterAddNew(ByVal sender As Object, ByVal newObject As IDatabaseObject)
    Public Event AfterUpdate(ByVal sender As Object, ByVal updatedObject As IDatabaseObject)
    Public Event AfterDelete(ByVal sender As Object, ByVal deletedObject As IDatabaseObject)
    Public Event CurrentDataChanged(ByVal sender As Object, ByVal RowIndex As Integer)
    Public Event ComboColumnItemNotInList(ByVal sender As Object, ByVal row As DataGridViewRow, ByVal col As DataGridViewColumn, ByVal newItemText As String)

    Public Event CellBeginEdit(ByVal sender As Object, ByVal e As CellCancelEventArgs)
    Public Event PositionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    Public Event EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs)
    Public Event CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    Public Event RowStateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowStateChangedEventArgs)
    Public Event DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs)
    Public Event CellEnter(ByVal sender As Object, ByVal e As CellCancelEventArgs)
    Public Event RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs)
    Public Event MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Event CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
    Public Event CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)

    Public Event SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Properties"

    ' Default: False
    ' Gets or sets a value indicating whether the user can edit the cells of the DataGridView control.
    ' Remark: When this property is set, the ReadOnly property will automatically get set.
    <System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Browsable(True)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return Me.dgv.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.dgv.ReadOnly = Value
        End Set
    End Property

    ' Default: True
    ' Indicates whether to display row headers in a DataGridView control.
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Browsable(True)> _
    Public Property RowHeadersVisible() As Boolean
        Get
            Return Me.dgv.RowHeadersVisible
        End Get
        Set(ByVal Value As Boolean)
            Me.dgv.RowHeadersVisible = Value
        End Set
    End Property

    ' Default: True
    ' Gets or sets a value indicating whether to use visual
    ' styles for column and row headers in the DataGridView.
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Browsable(True)> _
    Public Property EnableHeadersVisualStyles() As Boolean
        Get
            Return Me.dgv.EnableHeadersVisualStyles
        End Get
        Set(ByVal Value As Boolean)
            Me.dgv.EnableHeadersVisualStyles = Value
        End Set
    End Property

    ' Returns/sets the index of the first row displayed on the control. Safely checks values and will
    ' not raise an error. If an invalid index is set, then ignores it.
    <System.ComponentModel.Browsable(False)> _
    Public Property FirstDisplayedScrollingRowIndex() As Integer
        Get
            Return Me.dgv.FirstDisplayedScrollingRowIndex
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values are ignored instead of raising an error.
            If Value > -1 AndAlso Value < Me.dgv.Rows.Count Then
                Me.dgv.FirstDisplayedScrollingRowIndex = Value
            End If
        End Set
    End Property

    ' Gets or sets a value indicating whether the grid allows the editing of its contents 
    ' and how users will enter edit mode.
    ' Default: EditOnEnter
    <System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.DefaultValue(DataGridViewEditMode.EditOnEnter), _
    System.ComponentModel.Browsable(True)> _
    Public Property EditMode() As DataGridViewEditMode
        Get
            Return Me.dgv.EditMode
        End Get
        Set(ByVal value As DataGridViewEditMode)
            Me.dgv.EditMode = value
        End Set
    End Property

    ' Gets a value indicating the control currently in edit mode on the DataGridView.
    Public ReadOnly Property EditingControl() As Control
        Get
            Return Me.dgv.EditingControl
        End Get
    End Property

    Public ReadOnly Property SelectedRows() As DataGridViewSelectedRowCollection
        Get
            Return Me.dgv.SelectedRows
        End Get
    End Property

    Public ReadOnly Property SelectedCells() As DataGridViewSelectedCellCollection
        Get
            Return Me.dgv.SelectedCells
        End Get
    End Property

    Public Enum CheckForChangesModeEnum
        OnRowValidating
        OnDataGridLeave
    End Enum
    ''' <summary>
    ''' Gets or sets when the control will check if the user has made any changes that need saved.
    ''' </summary>
    ''' <value>Specifies when to check to see if any records need to be saved.</value>
    ''' <returns>Enumeration specifying when to check if any records must be saved.</returns>
    <Description("Specifies how or when the user is prompted to save changes to existing data."), _
    Category("Behavior"), _
    DefaultValue("OnRowValidating"), _
    Browsable(True)> _
    Public Property CheckForChangesMode() As CheckForChangesModeEnum
        Get
            Return Me.m_CheckChangesMode
        End Get
        Set(ByVal value As CheckForChangesModeEnum)
            Me.m_CheckChangesMode = value
        End Set
    End Property
    Private m_CheckChangesMode As CheckForChangesModeEnum = CheckForChangesModeEnum.OnRowValidating


    ' Default: Microsoft Sans Serif, 8.25pt
    ' Gets or sets the font applied to columns in the DataGridView.
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True)> _
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
            Me.dgv.Font = value
        End Set
    End Property

    ' Gets or sets the default cell style settings.
    ' Default for column: [Font: Microsoft Sans Serif, 8.25pt
    '                      BackColor: Window
    '                      ForeColor: WindowText
    '                      SelectionBackColor: Highlight
    '                      SelectionForeColor: HighlightText
    '                      Key: System]
    ' Warning: If the current cell's style was changed before setting this property, the current cell's style is unchanged
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True)> _
    Public Property DefaultCellStyle() As System.Windows.Forms.DataGridViewCellStyle
        Get
            Return Me.dgv.DefaultCellStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.DataGridViewCellStyle)
            Me.dgv.DefaultCellStyle = Value
        End Set
    End Property

    ' Gets or sets the default column header style for columns in the DataGridView control.
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True)> _
    Public Property ColumnHeadersDefaultCellStyle() As System.Windows.Forms.DataGridViewCellStyle
        Get
            Return Me.dgv.ColumnHeadersDefaultCellStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.DataGridViewCellStyle)
            Me.dgv.ColumnHeadersDefaultCellStyle = Value
        End Set
    End Property

    ' Gets/sets the background color of the dgv
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True)> _
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            ' Returns the grid's background, which the setter keeps in step with the control's own
            ' BackColor.
            Return Me.dgv.BackgroundColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
            Me.dgv.BackgroundColor = Value
        End Set
    End Property

    ' The collection of rows that make up the DataGridView control.
    Public ReadOnly Property Rows() As DataGridViewRowCollection
        Get
            Return Me.dgv.Rows
        End Get
    End Property

    ' Default: False
    ' Determine whether users are allowed to add rows to the control's 
    ' binding source by typing information into the row for new records.
    <System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Browsable(True)> _
    Public Shadows Property AllowUserToAddRows() As Boolean
        Get
            ' Only stored. It takes effect on the next DataSource assignment, which sets AllowNew
            ' and may request a blank record, and it is read by Delete and SaveChanges.
            Return m_bAllowAdd
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowAdd = Value
        End Set
    End Property
    Private m_bAllowAdd As Boolean = False

    ' Default: True
    ' Gets or sets a value indicating whether the user can delete rows from the DataGridView.
    <System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Browsable(True)> _
    Public Shadows Property AllowUserToDeleteRows() As Boolean
        Get
            Return m_bAllowDelete
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowDelete = Value
            If Not Me.dgv Is Nothing Then Me.dgv.AllowUserToDeleteRows = Value
        End Set
    End Property
    Private m_bAllowDelete As Boolean = True

    ' Retrieve the column at the given index
    Default Public ReadOnly Property Column(ByVal index As Integer) As DataGridViewColumn
        Get
            Return Me.dgv.Columns(index)
        End Get
    End Property

    ' Retrieve the column with the given name
    Default Public ReadOnly Property Column(ByVal name As String) As DataGridViewColumn
        Get
            Return Me.dgv.Columns(name)
        End Get
    End Property

    Public ReadOnly Property Columns() As DataGridViewColumnCollection
        Get
            Return Me.dgv.Columns
        End Get
    End Property

    ' Gets or sets a value that determines the height of each row based on its contents.
    Public Property RowHeight() As Integer
        Get
            Return Me.dgv.RowTemplate.Height
        End Get

        Set(ByVal value As Integer)
            Me.dgv.RowTemplate.Height = value
        End Set
    End Property

    ' Gets value indicating whether and how automatic row sizing is enabled.
    <System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Browsable(True)> _
    Public Property AutoSizeRowsMode() As System.Windows.Forms.DataGridViewAutoSizeRowsMode
        Get
            Return Me.dgv.AutoSizeRowsMode
        End Get
        Set(ByVal Value As System.Windows.Forms.DataGridViewAutoSizeRowsMode)
            Me.dgv.AutoSizeRowsMode = Value
        End Set
    End Property

    ' Gets value indicating whether and how automatic column sizing is enabled.
    <System.ComponentModel.Category("Behavior"), _
     System.ComponentModel.Browsable(True)> _
    Public Property AutoSizeColumnsMode() As System.Windows.Forms.DataGridViewAutoSizeColumnsMode
        Get
            Return Me.dgv.AutoSizeColumnsMode
        End Get
        Set(ByVal Value As System.Windows.Forms.DataGridViewAutoSizeColumnsMode)
            Me.dgv.AutoSizeColumnsMode = Value
        End Set
    End Property
    Public ReadOnly Property Item(ByVal colIndex As Integer, ByVal rowIndex As Integer) As DataGridViewCell
        Get
            Return Me.dgv(colIndex, rowIndex)
        End Get
    End Property

    Public Event DataSourceChanged As EventHandler
    ''' <summary>
    ''' Gets or sets the enumerable collection returning rows of data this control will be bound to/bind to.
    ''' </summary>
    ''' <returns>List of data items used to build the DataGridView.</returns>
    ''' <value>IEnumerble list of items.</value>
    Public Property DataSource() As System.Collections.IList
        Get
            If Not Me.m_BindingSource Is Nothing Then
                Return CType(Me.m_BindingSource.DataSource, System.Collections.IList)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As System.Collections.IList)
            ' Computed before the old binding source is replaced, because afterwards there is no
            ' previous list to compare against. It is True when there was no binding source yet or
            ' when Value is a different list instance. Reassigning the same list rebinds the grid
            ' but raises no DataSourceChanged.
            Dim bDataSourceChanged As Boolean = Me.m_BindingSource Is Nothing OrElse (Value Is Me.m_BindingSource.DataSource = False)

            ' dispose of binding source
            If Not Me.m_BindingSource Is Nothing Then
                ' Assigning a new instance to the WithEvents field moves the Handles subscriptions
                ' below to the new binding source.
                Me.m_BindingSource.Dispose()
            End If

            ' Create a new binding source
            Me.m_BindingSource = New System.Windows.Forms.BindingSource

            Me.m_BindingSource.DataSource = Value
            ' Mirrors AllowUserToAddRows as it is at assignment time; later changes need
            ' DataSource to be set again.
            Me.m_BindingSource.AllowNew = Me.AllowUserToAddRows

            If Me.AllowUserToAddRows AndAlso Not Value Is Nothing Then
                ' If user decided that a new object is needed, then the new record 
                '  will be created when placing focus on the grid.
                Dim bNeedNew As Boolean = True
                ' Every item must implement IDatabaseObject or the loop throws. A new object with
                ' no changes counts as an existing blank row, so rebinding does not add a second
                ' one. An empty list always requests one.
                For Each DbObj As IDatabaseObject In Value
                    If DbObj.IsNew = True AndAlso DbObj.HasChanges = False Then
                        bNeedNew = False
                        Exit For
                    End If
                Next

                ' Raised before the grid is rebound, so the new object goes into Value through the
                ' new binding source. It throws if no handler supplies an object.
                If bNeedNew Then OnNeedNewObject()
            End If

            ' Bind the grid to the binding source 
            Me.dgv.DataSource = Me.m_BindingSource

            If bDataSourceChanged Then
                ' Raise the DataSourceChanged event!
                RaiseEvent DataSourceChanged(Me, New System.EventArgs)
            End If

            Me.dgv.AllowUserToDeleteRows = Me.AllowUserToDeleteRows
        End Set
    End Property

    ''' <summary>
    ''' Returns the binding source used by the control.
    ''' </summary>
    ''' <remarks>May be used to restrict new objects by setting RemoveNew property = True</remarks>
    Public ReadOnly Property BindingSource() As BindingSource
        Get
            Return Me.m_BindingSource
        End Get
    End Property

    ' Gets or sets the current cell in the DataGridView.
    Public Property CurrentCell() As DataGridViewCell
        Get
            Return Me.dgv.CurrentCell
        End Get
        Set(ByVal value As DataGridViewCell)
            Me.dgv.CurrentCell = value
        End Set
    End Property

    ''' <summary>
    ''' The current IDatabaseObject object this binding source is positioned on.
    ''' </summary>
    Public Shadows ReadOnly Property Current() As IDatabaseObject
        Get
            Dim DbObj As IDatabaseObject = Nothing
            ' Returns Nothing, rather than throwing, when the current item is missing or does not
            ' implement IDatabaseObject.
            If Not Me.m_BindingSource Is Nothing AndAlso Not Me.m_BindingSource.Current Is Nothing AndAlso TypeOf Me.m_BindingSource.Current Is IDatabaseObject Then
                DbObj = CType(Me.m_BindingSource.Current, IDatabaseObject)
            End If
            Return DbObj
        End Get
    End Property


#End Region

#Region " Methods"

    ''' <summary>
    ''' Puts the current cell in edit mode unless the control is read only.
    ''' </summary>
    ''' <param name="selectAll">True to select all the cell's contents.</param>
    ''' <returns>true if the current cell is already in edit mode or successfully enters edit mode; otherwise, false.</returns>
    Public Function BeginEdit(ByVal selectAll As Boolean) As Boolean
        If Me.ReadOnly Then
            Return False
        Else
            Return Me.dgv.BeginEdit(selectAll)
        End If
    End Function

    ''' <summary>
    ''' Requests a new object through the NeedNewObject event and adds it to the datasource.
    ''' </summary>
    Public Overloads Sub Add()
        If Not Me.ReadOnly Then
            Me.OnNeedNewObject()
        End If
    End Sub

    ' Asks the owner for a new object and adds it to the datasource
    Private Sub OnNeedNewObject()
        Dim e As New AddingNewEventArgs
        RaiseEvent NeedNewObject(Me, e)

        If e.NewObject Is Nothing Then
            ' Add() reaches here whatever AllowUserToAddRows is set to, so any call without a
            ' NeedNewObject handler that sets NewObject ends in this exception.
            Throw New NotImplementedException("When allowing users to add new records to the CollectionDataGridView (AllowUserToAddRows=True), you must handle the NeedNewObject event AND set the AddingNewEventArgs.NewObject!")
        End If

        ' NewObject must implement IDatabaseObject, or the cast throws.
        Me.Add(CType(e.NewObject, IDatabaseObject))
    End Sub

    Public Shadows Sub AutoResizeColumns(Optional ByVal autoSizeColumnsMode As DataGridViewAutoSizeColumnMode = DataGridViewAutoSizeColumnMode.AllCells)
        Me.dgv.AutoResizeColumns(autoSizeColumnsMode)
    End Sub
    Public Sub AutoResizeRows()
        Me.dgv.AutoResizeRows()
    End Sub
    Public Sub UpdateRowHeightInfo()
        ' Refreshes height info from row 0 through the last row. It is skipped for an empty grid,
        ' where row 0 does not exist.
        If Me.dgv.Rows.Count > 0 Then
            Me.dgv.UpdateRowHeightInfo(0, True)
        End If
    End Sub

    ''' <summary>
    ''' Aborts edits in progress.
    ''' </summary>
    ''' <returns>true if the edit is aborted; otherwise, false.</returns>
    Public Shadows Function CancelEdit() As Boolean
        Return Me.dgv.CancelEdit()
    End Function


    ''' <summary>
    ''' It may be used to insert a column into a specific location.  Note: This is a convenience method 
    ''' so that the user does not automatically have to try to add columns by setting the Columns.Add() method.
    ''' </summary>
    ''' <param name="index">The column's index value </param>
    ''' <param name="col">The DataGridViewColumn object to be added.</param>
    Public Sub AddColumnAt(ByVal index As Integer, ByVal col As DataGridViewColumn)
        ' Only combo box and text box columns are restyled; other column types are added
        ' unchanged.
        If TypeOf col Is DataGridViewComboBoxColumn Then
            Dim dgCmbCol As DataGridViewComboBoxColumn = DirectCast(col, DataGridViewComboBoxColumn)
            dgCmbCol.FlatStyle = FlatStyle.Flat
            dgCmbCol.AutoComplete = True
        ElseIf TypeOf col Is DataGridViewTextBoxColumn Then
            DirectCast(col, DataGridViewTextBoxColumn).DefaultCellStyle.WrapMode = DataGridViewTriState.True
        End If

        Me.dgv.Columns.Insert(index, col)
    End Sub

    ''' <summary>
    ''' Adds a column to the control's column collection.
    ''' </summary>
    ''' <param name="col">The column to be added to the end of the collection.</param>
    ''' <returns>A DataGridViewColumn object representing the column that was added</returns>
    ''' <exception cref="InvalidOperationException">The provided <see cref="DataGridViewColumn"/> is a <see cref="DataGridViewColumn.SortMode">SortMode</see> of Automatic.</exception>
    ''' <exception cref="System.ArgumentNullException">The provided column is null</exception>
    Public Function AddColumn(ByVal col As DataGridViewColumn) As Integer
        If TypeOf col Is DataGridViewComboBoxColumn Then
            Dim dgCmbCol As DataGridViewComboBoxColumn = DirectCast(col, DataGridViewComboBoxColumn)
            dgCmbCol.FlatStyle = FlatStyle.Flat
            dgCmbCol.AutoComplete = True
        ElseIf TypeOf col Is DataGridViewTextBoxColumn Then
            DirectCast(col, DataGridViewTextBoxColumn).DefaultCellStyle.WrapMode = DataGridViewTriState.True
        End If

        Return Me.dgv.Columns.Add(col)
    End Function

    ''' <summary>
    ''' Adds the DbObject specified (if it implements IDatabaseObject interface) to the List returned by datasource
    ''' </summary>
    ''' <remarks>It must implement IDatabaseObject to be added to the datasource</remarks>
    Public Overloads Sub Add(ByVal dbObj As fenvibex.DataTools.IDatabaseObject)
        ' Does nothing when no DataSource has been assigned or when the control is read-only.
        If Not Me.BindingSource Is Nothing AndAlso Not Me.ReadOnly Then
            ' Add Item to data source.
            Dim index As Integer = Me.BindingSource.Add(dbObj)
            ' Set the current cell = new record.  Does not seem to set current position for some reason
            Me.BindingSource.Position = index

            ' Set the grid's current cell to a new record and begin editing
            If Not Me.dgv.CurrentCell Is Nothing Then Me.BeginEdit(True)
        End If
    End Sub

    Public Sub DeleteCurrent(Optional ByVal promptUser As Boolean = True)
        If Not Me.ReadOnly Then
            ' A missing current item makes Delete return without doing anything.
            Dim dbObj As IDatabaseObject = CType(Me.m_BindingSource.Current, IDatabaseObject)
            Me.Delete(dbObj, promptUser)
        End If
    End Sub

    Public Class CheckForChangesResult
        Public Value As CheckForChangesResultValue
        Public Sub New(ByVal _value As CheckForChangesResultValue)
            Me.Value = _value
        End Sub
    End Class
    Public Enum CheckForChangesResultValue
        Unknown
        ChangesSaved
        ChangesCancelled
        CannotSaveChanges
        NoChangesToSave
        ErrorSaving
    End Enum
    ' Iterates through the grid, checks the underlying datasource to see if changes 
    '  have been made, and asks user if they want to save changes made to items.
    Private Function CheckForChanges(ByRef dbObjects As IDatabaseObject(), Optional ByVal promptUser As Boolean = True) As CheckForChangesResult
        If Me.ReadOnly Then
            Return New CheckForChangesResult(CheckForChangesResultValue.NoChangesToSave)
        End If

        ' Commits any open cell edit so HasChanges includes it.
        Me.dgv.EndEdit()

        Dim result As New CheckForChangesResult(CheckForChangesResultValue.Unknown)
        If dbObjects Is Nothing Then Return New CheckForChangesResult(CheckForChangesResultValue.NoChangesToSave)

        ' promptSave means "already asked". When promptUser is False it starts True and saveAll
        ' stays Yes, so modified existing records are saved without a question.
        Dim promptSave As Boolean = Not promptUser 'If prompt is not necessary, then we've already prompted the user
        Dim saveAll As DialogResult = DialogResult.Yes
        Dim msg As String = "Do you wish to save changes that have been made?" & _
                            Environment.NewLine & Environment.NewLine & _
                            "Click 'Yes' to save changes or 'No' to discard all changes."

        Dim objsToProcess As New List(Of IDatabaseObject)

        Dim saveChange As Boolean
        For Each dbObj As IDatabaseObject In dbObjects
            If dbObj Is Nothing Then Continue For

            If dbObj.HasChanges Then
                ' New records skip BeforeUpdate and are always queued. Existing records can be
                ' vetoed by a BeforeUpdate handler, and a vetoed record is neither saved nor
                ' reloaded here.
                saveChange = dbObj.IsNew
                If saveChange = False Then
                    ' Since object exists in the database already, allow user a chance to prevent changes by cancelling event
                    Dim e As New CancelEventArgs(dbObj)
                    RaiseEvent BeforeUpdate(Me, e)
                    saveChange = Not e.Cancel

                    If Not saveChange Then result.Value = CheckForChangesResultValue.CannotSaveChanges
                End If

                ' Add the record: if it is a new record, the record must be added.
                '                 if a previously existing record, it has not been prevented from being saved
                If saveChange Then objsToProcess.Add(dbObj)
            End If
        Next

        ' NoChangesToSave is reported only when nothing was queued and no BeforeUpdate handler
        ' vetoed a record. A veto keeps CannotSaveChanges.
        If objsToProcess.Count = 0 AndAlso result.Value <> CheckForChangesResultValue.CannotSaveChanges Then result.Value = CheckForChangesResultValue.NoChangesToSave

        For Each dbObj As IDatabaseObject In objsToProcess
            Dim bSaveChanges As Boolean = dbObj.IsNew
            If bSaveChanges = False Then
                ' One Yes/No question per call covers every modified existing record. New records
                ' never trigger it, and the default button is No.
                If promptSave = False Then
                    ' Ask user if they want to save changes, but only once.
                    saveAll = MessageBox.Show(Me.ParentForm, msg, _
                                              "Save Changes", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
                    promptSave = True
                End If

                bSaveChanges = (saveAll = DialogResult.Yes)
            End If

            ' Save changes if there are any and the user didn't prevent those changes by 
            '   not allowing preceding them
            If dbObj.IsNew OrElse bSaveChanges Then
                Dim bWasSaved As Boolean = Me.SaveChanges(dbObj)

                ' Result precedence is ErrorSaving over ChangesCancelled over ChangesSaved, and
                ' ChangesSaved can replace CannotSaveChanges or NoChangesToSave. For example, with
                ' modified records A, B and C, if A saves, B fails and C saves, the result goes
                ' ChangesSaved, then ErrorSaving, and stays ErrorSaving.
                If bWasSaved AndAlso _
                    result.Value <> CheckForChangesResultValue.ChangesCancelled AndAlso _
                    result.Value <> CheckForChangesResultValue.ErrorSaving Then
                    result.Value = CheckForChangesResultValue.ChangesSaved
                End If

                ' A failed save of an existing record reloads it, so the user's edits are
                ' discarded. A new record that fails to save is left as it is.
                If bWasSaved = False AndAlso dbObj.IsNew = False Then
                    dbObj.ReLoad()
                    result.Value = CheckForChangesResultValue.ErrorSaving
                End If
            Else
                If dbObj.IsNew = False Then
                    If result.Value <> CheckForChangesResultValue.ErrorSaving Then
                        ' If the user chose to cancel, then this result will not be changed by the code below
                        '   But if an error occured while saving then it would have already been set
                        result.Value = CheckForChangesResultValue.ChangesCancelled
                    End If

                    ' Reset changes 
                    dbObj.ReLoad()
                End If
            End If
        Next

        Return result
    End Function

#Region " Must Call These - Their Name Should Really Include the Word Button"
    ''' <summary>
    ''' Completes the edit of the current row in the DataGridView and pushes pending changes to the data source.
    ''' Call this method to force any pending changes in the DataGridView to be pushed to the data source when
    '''  checking if changes were made to this grid.
    ''' </summary>
    ''' <returns>true if the edit completes successfully; otherwise, false.</returns>
    Public Function EndEdit() As Boolean
        If Not Me.dgv Is Nothing Then
            If Not Me.BindingSource Is Nothing Then
                ' Commits the binding source's current item first, then the grid's cell edit.
                ' Validate then runs focus validation, which can raise RowValidating and save. The
                ' function returns False if the cell edit or validation is refused.
                Me.BindingSource.EndEdit()
            End If

            If Me.dgv.EndEdit() Then
                Return Me.Validate()
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Checks the selected record for changes (to see if the row should be saved to the database).
    ''' </summary>
    ''' <returns>If there is a selected row</returns>
    ''' <remarks>ONLY needs to be called prior to deleting a database row to verify user wants to delete, and that any changes made have been saved first</remarks>
    Public Function CheckCurrentForChanges() As Boolean
        ' Position is -1 when the list is empty. True means a row was checked, not that it was
        ' saved.
        If Me.BindingSource Is Nothing OrElse EndEdit() = False OrElse Me.BindingSource.Position <= -1 Then Return False

        Me.CheckForChanges(New IDatabaseObject() {CType(Me.BindingSource.Current, IDatabaseObject)})
        Return True
    End Function

    ''' <summary>
    ''' Checks the entire collection for any items needing to be saved (new or modified records).
    ''' </summary>
    ''' <remarks>Calling this method and REQUIRED when borrowing records from the datagridview (i.e. those edited/added inside
    ''' datagridview 3rd party development).  It follows same logic as CheckCurrentForChanges but checks all records.
    ''' This MUST be called or else the objects that have been modified will remain in the database</remarks>
    Public Function CheckAllForChanges(Optional ByVal promptUser As Boolean = True) As CheckForChangesResult
        Dim outValue As New CheckForChangesResult(CheckForChangesResultValue.NoChangesToSave)
        If Me.DataSource Is Nothing OrElse EndEdit() = False Then Return outValue

        ' Works on a snapshot array because saving a new record can call OnNeedNewObject, which
        ' adds to the same list while it is being processed. CopyTo requires every item to
        ' implement IDatabaseObject.
        Dim arr As Array = Array.CreateInstance(GetType(IDatabaseObject), Me.DataSource.Count)
        Me.DataSource.CopyTo(arr, 0)

        outValue = CheckForChanges(arr, promptUser)

        Return outValue
    End Function
#End Region

    Public Function SetSelected(ByVal dbObj As IDatabaseObject) As Boolean
        If dbObj Is Nothing Then Return False

        Dim outValue As Boolean = False

        Dim rowIndex As Integer = Me.DataSource.IndexOf(dbObj)
        If rowIndex > -1 Then
            Dim colIndex As Integer = -1
            ' Takes the first visible column in collection order, because the grid refuses an
            ' invisible cell as its current cell.
            For Each col As DataGridViewColumn In Me.dgv.Columns
                If col.Visible Then
                    colIndex = Me.dgv.Columns.IndexOf(col)
                    Exit For
                End If
            Next

            If colIndex > -1 Then
                Dim selectedCell As DataGridViewCell = Me.dgv.Item(colIndex, rowIndex)
                If Not selectedCell Is Nothing Then
                    ' User can never see the 1st row, so force it to be displayed
                    '  otherwise possible lost time for the user has to scroll past the 
                    '  grids edges
                    Me.dgv.FirstDisplayedCell = selectedCell
                    Me.CurrentCell = selectedCell
                    outValue = True
                End If
            End If
        End If

        ' False when the object is not in the list or no column is visible.
        Return outValue
    End Function

    Private Sub Delete(ByRef DbObject As IDatabaseObject, Optional ByVal promptUser As Boolean = True)
        If DbObject Is Nothing OrElse Me.ReadOnly Then Return

        ' BeforeDelete runs before any question, so a handler can veto silently.
        Dim cancel As New CancelEventArgs(DbObject)
        RaiseEvent BeforeDelete(Me, cancel)
        If cancel.Cancel Then
            Return
        End If

        Dim deleteIt As DialogResult = DialogResult.Yes
        If promptUser Then
            ' A new record with no changes is removed without asking. Both questions default to
            ' No.
            If DbObject.IsNew = False OrElse DbObject.HasChanges Then
                If DbObject.IsNew Then
                    deleteIt = MessageBox.Show(Me.ParentForm, "Are you sure you want to UnDo your changes to the new record?", _
                                               "Delete Record", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                Else
                    deleteIt = MessageBox.Show(Me.ParentForm, "Are you sure you want to delete the current record?", _
                                               "Delete Record", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                End If
            End If
        End If

        If deleteIt = DialogResult.Yes Then
            ' Remembers whether the removed row was the blank add-row, so a replacement is
            ' requested after removal.
            Dim requestedNewObject As Boolean = DbObject.IsNew And Me.AllowUserToAddRows
            ' The binding-source index is used as the grid row index. This relies on each grid row
            ' matching one binding-source position, which holds while the grid's own add-row stays
            ' off.
            Dim currRowIndex As Integer = Me.BindingSource.IndexOf(DbObject)

            ' Delete row/object from db
            If DbObject.IsNew = False Then DbObject.Delete()
            ' Always remove from the datasource layer.  Did not add record as it is deleted.
            Me.BindingSource.RemoveAt(currRowIndex)

            ' Set the last records as current if there are any records (and if necessary)
            If currRowIndex > Me.dgv.Rows.Count - 1 And Me.dgv.Rows.Count > 0 Then
                Me.dgv.Item(0, Me.dgv.Rows.Count - 1).Selected = True
            ElseIf Me.dgv.Rows.Count > 0 Then
                Me.dgv.Item(0, currRowIndex).Selected = True
            End If

            RaiseEvent AfterDelete(Me, DbObject)

            ' If the user previously selected (requested) to add a new record by choosing the last row.  Re-added b/c the delete option was chosen first
            If requestedNewObject Then
                ' The blank add-row was removed, so a new one is requested to take its place.
                Me.OnNeedNewObject()
            End If
        End If
    End Sub

    ' Prompts the user to save changes to db and adds to the datasource layer
    Private Function SaveChanges(ByRef dbObj As IDatabaseObject, Optional ByVal checkForDbChanges As Boolean = True) As Boolean
        If Me.ReadOnly Then Return False
        Dim bWasSaved As Boolean = False

        If dbObj Is Nothing Then Return False
        Try
            ' Captured before Add, because the save may move the object within the list.
            Dim newIndex As Integer = Me.BindingSource.IndexOf(dbObj)
            If dbObj.IsNew Then
                Dim e As New AddNewCancelEventArgs(dbObj)
                RaiseEvent BeforeAddNew(Me, e)
                If Not e.Cancel Then
                    bWasSaved = dbObj.Add()
                    If bWasSaved Then
                        ' A list that no longer finds the object in its place (a list keyed by
                        ' ID, now that the object has its ID) gets it again. A list that still
                        ' holds it is left alone: adding it again announces a row that is not
                        ' there, which Mono's grid shows as an extra empty row.
                        If newIndex > -1 AndAlso Me.BindingSource.IndexOf(dbObj) <> newIndex Then
                            ' After the database add succeeds, the object is added to the binding
                            ' source again and its earlier entry removed. With a list that
                            ' appends, it ends up last. For example, at position 1 of 4 it is
                            ' appended at 4, entry 1 is removed, and it sits at 3.
                            If Me.BindingSource.Add(dbObj) <> newIndex Then
                                Me.BindingSource.RemoveAt(newIndex)
                            End If
                        End If
                        RaiseEvent AfterAddNew(Me, dbObj)
                        ' Each saved new record immediately requests the next blank record, which
                        ' is added to the list.
                        If Me.AllowUserToAddRows Then Me.OnNeedNewObject()
                    End If
                Else
                    ' ResetObject is honoured only when the add was cancelled.
                    If e.ResetObject Then
                        dbObj.ReLoad()
                    End If
                End If
            Else
                bWasSaved = dbObj.Update(checkForDbChanges)
                If bWasSaved Then RaiseEvent AfterUpdate(Me, dbObj)
            End If
        Catch dbex As UnderlyingDataHasChangedException
            If MessageBox.Show(Me.ParentForm, _
                                "The record you are trying to save has been changed by another user." & Environment.NewLine & Environment.NewLine & _
                                "Click 'Yes' to overwrite these changes, or 'No' lose your changes.", _
                                "Data Has Changed", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                bWasSaved = SaveChanges(dbObj, False)
            End If
        End Try

        Return bWasSaved
    End Function
#End Region


#Region " Form events"

    Private Sub Form_Closing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Skips when another handler has already cancelled closing, or when the control was never
        ' created or never given a DataSource.
        If Me.ReadOnly OrElse Me.IsDisposed OrElse Me.Created = False OrElse e.Cancel = True OrElse Me.BindingSource Is Nothing Then Return

        ' Ensure user has an opportunity to save any changes to database
        If Me.CheckForChangesMode = CheckForChangesModeEnum.OnRowValidating Then
            ' Check the last row for changes since that data may not be saved yet
            Me.CheckCurrentForChanges()
        Else
            ' Because user has no way of knowing that changes were made to the modified records since 
            '   a modified record wasn't saved by setting its focus on another record then force them to save changes
            Me.CheckAllForChanges(True)
        End If

        ' UnDo any new records
        Dim readyToRemove As New ArrayList
        ' Blank new records are collected first and removed in a second loop, because removing
        ' from a list while iterating it with For Each throws.
        Dim list As System.Collections.IList = TryCast(Me.BindingSource.DataSource, Collections.IList)
        If Not list Is Nothing Then
            For Each dbObj As IDatabaseObject In list
                If TypeOf dbObj Is IDatabaseObject AndAlso dbObj.IsNew AndAlso dbObj.HasChanges = False Then
                    readyToRemove.Add(dbObj)
                End If
            Next

            For Each dbObj As IDatabaseObject In readyToRemove
                list.Remove(dbObj)
            Next
        End If
    End Sub

#End Region

#Region " General support"

    Private Sub CollectionDataGridView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Hooked at Load rather than in New, because the control has no parent form until it is
        ' sited. The null check makes sure the handler is attached only once.
        If Me.m_Form Is Nothing Then
            Dim parent As Object = Me.ParentForm
            Do Until IsNothing(parent) = True Or TypeOf parent Is Form
                If TypeOf parent Is System.Windows.Forms.ContainerControl Then
                    parent = CType(parent, ContainerControl).ParentForm
                ElseIf TypeOf parent Is Control Then
                    parent = CType(parent, Control).Parent
                End If
            Loop

            ' Get the parent form to close against.  Form closing event is fired.
            If IsNothing(parent) = False Then
                Me.m_Form = CType(parent, Form)
                AddHandler Me.m_Form.FormClosing, AddressOf Form_Closing
            End If
        End If
    End Sub

    Private m_Form As Form = Nothing

    Private WithEvents m_BindingSource As System.Windows.Forms.BindingSource = Nothing

    ''' <summary>
    ''' Raised only for changes at the current position. A reset on an empty list reports -1, since
    ''' both NewIndex and Position are -1.
    ''' </summary>
    Private Sub BindingSource_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles m_BindingSource.ListChanged
        ' Synchronize any other objects that happen to be hoked up to the binding source's position changes
        If e.NewIndex = Me.BindingSource.Position Then ' Two way request - Datagrid to other objects bound to the binding source
            RaiseEvent CurrentDataChanged(Me, e.NewIndex)
        End If
    End Sub
    ' Occurs when the binding source's datasource has been changed to another object.
    Private Sub BindingSource_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_BindingSource.DataSourceChanged
        For Each bind As Binding In Me.m_BindingSource.CurrencyManager.Bindings
            AddHandler bind.Control.GotFocus, AddressOf BoundControl_GotFocus
            AddHandler bind.Control.LostFocus, AddressOf BoundControl_LostFocus
        Next
    End Sub
    Private m_FocusedControl As Control = Nothing
    ' When control has the focus, set the BackColor a certain way
    Private Sub BoundControl_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Me.m_FocusedControl = CType(sender, Control)
        Me.m_FocusedControl.BackColor = SystemColors.Window
    End Sub
    ' When control looses the focus, set the BackColor a certain way
    Private Sub BoundControl_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If Not Me.m_FocusedControl Is Nothing Then Me.m_FocusedControl.BackColor = SystemColors.Control
        If Me.m_FocusedControl Is sender Then Me.m_FocusedControl = Nothing

        ' The following ensure binding is occurring when there are bound controls on the form.
        '   This method is called from the LostFocus event of the bound control.
        Me.BindingSource.EndEdit()
    End Sub

    Private Sub m_BindingSource_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_BindingSource.PositionChanged
        RaiseEvent PositionChanged(sender, e)
    End Sub
    Private Sub dgv_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgv.EditingControlShowing
        RaiseEvent EditingControlShowing(sender, e)
    End Sub
    Private Sub dgv_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgv.DefaultValuesNeeded
        RaiseEvent DefaultValuesNeeded(sender, e)
    End Sub
    Private Sub dgv_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgv.RowsAdded
        RaiseEvent RowsAdded(sender, e)
    End Sub
    Private Sub dgv_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgv.MouseMove
        RaiseEvent MouseMove(sender, e)
    End Sub
    Private Sub dgv_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles dgv.CellPainting
        RaiseEvent CellPainting(sender, e)
    End Sub
    Private Sub dgv_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
        RaiseEvent CellFormatting(sender, e)
    End Sub

#End Region

    Private Sub dgv_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgv.CellBeginEdit
        ' Rows at or beyond the binding source's count have no bound object, so editing them is
        ' refused.
        If Me.ReadOnly OrElse BindingSource Is Nothing OrElse e.RowIndex >= BindingSource.Count Then
            e.Cancel = True
        Else
            ' NOTE: e.Row.DataBoundItem returns the underlying DataGridViewRow object
            '          e.RowIndex returns the RowIndex property of the DataGridViewRow

            ' In order to have a response from the code here and in the Form's (other) event, we must pass information back and forth
            ' Raise the event 
            Dim result As New CellCancelEventArgs(BindingSource(e.RowIndex), e.RowIndex, e.ColumnIndex)
            RaiseEvent CellBeginEdit(Me, result)
            ' The host's handler can veto the edit through Cancel.
            e.Cancel = result.Cancel
        End If
    End Sub

    Private Sub dgv_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellClick
        ' Header clicks report -1 for the row or column.
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            If TypeOf Me.dgv.Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then
                ' Programmatic handling of button column click event
                RaiseEvent ButtonCellClicked(Me, e)
            End If
        End If
    End Sub

    Private m_InsideGrid As Boolean = False
    Private Sub Cell_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellEnter
        ' This displays a grid column's dropdown when in edit mode as soon as the focus 
        '  is on the grid and you are in edit mode on a particular cell.
        If m_InsideGrid AndAlso Me.ReadOnly = False AndAlso Not Me.dgv.EditingControl Is Nothing AndAlso TypeOf Me.dgv.EditingControl Is ComboBox Then
            CType(Me.dgv.EditingControl, ComboBox).DropDownStyle = ComboBoxStyle.DropDown
            If CType(Me.dgv.EditingControl, ComboBox).DroppedDown = False Then CType(Me.dgv.EditingControl, ComboBox).DroppedDown = True
        End If

        ' The object comes from the binding source's Current, while the indices come from the
        ' entered cell.
        RaiseEvent CellEnter(sender, New CellCancelEventArgs(CType(BindingSource.Current, IDatabaseObject), e.RowIndex, e.ColumnIndex))
    End Sub

    ' Fix for manually changing the TextBox prior to leaving the cell/row.
    Private Sub Cell_Leave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellLeave
        Dim cell As DataGridViewCell = Me.dgv(e.ColumnIndex, e.RowIndex)
        If Not Me.ReadOnly Then
            ' Automatically select the first value in dropdown that begins with the same typed in letters when leaving cell
            If cell.IsInEditMode AndAlso Not Me.dgv.EditingControl Is Nothing AndAlso TypeOf Me.dgv.EditingControl Is ComboBox Then
                Dim cbo As ComboBox = CType(Me.dgv.EditingControl, ComboBox)
                If cbo.SelectedItem Is Nothing AndAlso Not cbo.Text = String.Empty Then
                    For Each itm As Object In cbo.Items
                        ' Only cComboBoxItem entries are matched, case-insensitively, against
                        ' their Display text, and the first match wins.
                        If TypeOf itm Is cComboBoxItem AndAlso String.Compare(CType(itm, cComboBoxItem).Display, cbo.Text, True) = 0 Then
                            cbo.SelectedIndex = cbo.Items.IndexOf(itm)
                            Exit For
                        End If
                    Next

                    ' Only expect a user to open combobox and select/type in an value.  
                    '  This is in case the user manually changed the values or actually typed in a value by force.
                    If cbo.SelectedItem Is Nothing Then
                        ' Lets the host add the typed text as a new item, since no existing item
                        ' matched it.
                        RaiseEvent ComboColumnItemNotInList(Me, Me.dgv.Rows(e.RowIndex), Me.dgv.Columns(e.ColumnIndex), cbo.Text)
                    End If
                End If
            End If

            ' Commits the cell value before the row is left.
            Me.dgv.EndEdit()
        End If

        RaiseEvent CellLeave(sender, e)
    End Sub
    Private Sub dgv_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellValidated
        ' reset textbox or other controls back to normal, not in error.
        Dim cell As DataGridViewCell = Me.dgv(e.ColumnIndex, e.RowIndex)
        ' Clears the error set by the DataError handler once the cell validates.
        cell.ErrorText = String.Empty
        cell.Style.ForeColor = Color.Black
    End Sub
    Private Sub dgv_CellValuePushed(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles dgv.CellValuePushed
        ' Event is not raised - supposedly NOT supported in VB.net?!?
    End Sub
    Private Sub dgv_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles dgv.DataBindingComplete
        ' Common settings applied to datagrid column types.  Can be changed programatically by the user.
        For Each col As DataGridViewColumn In Me.dgv.Columns
            ' Only settings still at their defaults are filled in, so styles set by the host
            ' before binding are kept. Alignment is always overwritten.
            If col.ValueType Is GetType(Date) Then
                ' For date columns, all nulls are MinValue
                If col.DefaultCellStyle.IsDataSourceNullValueDefault Then col.DefaultCellStyle.DataSourceNullValue = Date.MinValue '.Null is translated into it.  Can be anything for a date however.
                If col.DefaultCellStyle.IsNullValueDefault Then col.DefaultCellStyle.NullValue = ""
                ' String comparison with Nothing is also True for an empty string, so both cases
                ' get the default format.
                If col.DefaultCellStyle.Format = Nothing Then col.DefaultCellStyle.Format = "MM/dd/yyyy"
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ElseIf TypeOf col Is DataGridViewComboBoxColumn Then
                ' For the combo col, no value is zero - So must have behavior of zero translating to null for an integer (foreign key)
                If col.DefaultCellStyle.IsDataSourceNullValueDefault Then col.DefaultCellStyle.DataSourceNullValue = Nothing
                If col.DefaultCellStyle.IsNullValueDefault Then col.DefaultCellStyle.NullValue = ""
            End If
        Next
    End Sub
    Private Sub dgv_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgv.DataError
        If StoreParsedValue(Me.dgv, e) Then Return
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            Dim cell As DataGridViewCell = Me.dgv(e.ColumnIndex, e.RowIndex)
            ' Only the first error on a cell shows a message box. Repeated errors on an already
            ' flagged cell just refresh the text, so dialogs do not stack up.
            If e.Exception IsNot Nothing AndAlso cell.ErrorText = String.Empty Then
                Me.dgv.Rows(e.RowIndex).ErrorText = e.Exception.Message
                cell.ErrorText = e.Exception.Message
                cell.Style.ForeColor = Color.Red
                MessageBox.Show(Me.ParentForm, cell.ErrorText, "Data Input Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                ' this line avoids the popup error.  
                e.ThrowException = False
            ElseIf e.Exception IsNot Nothing Then
                Me.dgv.Rows(e.RowIndex).ErrorText = e.Exception.Message
                cell.ErrorText = e.Exception.Message
            End If
        End If
    End Sub
    Private Sub dgv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.DoubleClick
        ' Re-raises the grid's double-click as this control's own DoubleClick.
        Me.OnDoubleClick(e)
    End Sub
    Private Sub dgv_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.Enter
        ' Change status
        m_InsideGrid = True
    End Sub
    Private Sub dgv_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.Leave
        ' Change Status
        Me.m_InsideGrid = False
    End Sub
    Private Sub dgv_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.RowLeave
        ' Commits the pending cell edit so that RowValidating sees the final values.
        Me.dgv.EndEdit()
        If m_bCheckingRow Then Return
        m_bRowValidating = False
        m_RowLeft = Nothing
        If BindingSource IsNot Nothing AndAlso e.RowIndex >= 0 AndAlso e.RowIndex < BindingSource.Count Then m_RowLeft = TryCast(BindingSource(e.RowIndex), IDatabaseObject)
    End Sub

    ' Mono's grid raises RowLeave on every move of the current cell, within a row as well, and never
    ' RowValidating. The record left waits here for the next RowEnter: when another row was entered
    ' and no RowValidating has checked it, the row check runs then, and a refused row is made
    ' current again.
    Private m_RowLeft As IDatabaseObject = Nothing
    Private m_bRowValidating As Boolean = False
    Private m_bCheckingRow As Boolean = False
    Private Sub dgv_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.RowEnter
        If m_bCheckingRow Then Return
        Dim left As IDatabaseObject = m_RowLeft
        m_RowLeft = Nothing
        If left Is Nothing OrElse m_bRowValidating Then Return
        Dim index As Integer = BindingSource.IndexOf(left)
        If index > -1 AndAlso index <> e.RowIndex AndAlso Not RowIsValid(index) Then
            Me.BeginInvoke(New MethodInvoker(Sub() ReturnToRow(index)))
        End If
    End Sub
    ''' <summary>
    ''' Makes a refused row current again, as when RowValidating is cancelled, once the grid has
    ''' finished its move.
    ''' </summary>
    Private Sub ReturnToRow(ByVal rowIndex As Integer)
        If rowIndex >= Me.dgv.Rows.Count Then Return
        m_bCheckingRow = True
        Try
            Me.dgv.CurrentCell = Me.dgv(Math.Max(Me.dgv.CurrentCellAddress.X, 0), rowIndex)
        Finally
            m_bCheckingRow = False
        End Try
    End Sub
    ''' <summary>
    ''' When the focus leaves the grid, the grid checks the current row in RowValidating before it
    ''' raises Validating. Where it did not, the check runs here, and a refused row keeps the focus.
    ''' </summary>
    Private Sub dgv_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dgv.Validating
        m_RowLeft = Nothing
        If m_bRowValidating Then
            m_bRowValidating = False
        ElseIf Me.dgv.CurrentCellAddress.Y > -1 Then
            e.Cancel = Not RowIsValid(Me.dgv.CurrentCellAddress.Y)
        End If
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
    Private Sub dgv_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.RowValidated
        ' Reset errortext message
        Me.dgv.Rows(e.RowIndex).ErrorText = String.Empty
    End Sub
    Private Sub dgv_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgv.RowValidating
        m_bRowValidating = True
        CheckRow(e)
    End Sub
    Private Sub CheckRow(ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        If e.RowIndex < BindingSource.Count AndAlso e.RowIndex >= 0 Then
            Dim DbObj As IDatabaseObject = TryCast(BindingSource(e.RowIndex), IDatabaseObject)

            ' Validate the row that the focus is being lost from
            If DbObj IsNot Nothing AndAlso (Me.dgv.IsCurrentRowDirty Or DbObj.HasChanges) Then
                Dim ve As New ValidateObjectEventArgs(DbObj, e.RowIndex)
                RaiseEvent ValidateObject(Me, ve)

                ' Get the correct status for SaveChanges
                If ve.IsValid = False Then
                    ' Cancelling keeps focus on the invalid row.
                    e.Cancel = True
                    Return
                End If

                ' New records are saved on leaving the row in either mode. In OnDataGridLeave
                ' mode, changes to existing records wait for CheckAllForChanges, which also runs
                ' when the form closes.
                If Me.CheckForChangesMode = CheckForChangesModeEnum.OnRowValidating OrElse ve.DbObject.IsNew Then
                    Me.CheckForChanges(New IDatabaseObject() {ve.DbObject})
                End If
            End If
        End If
    End Sub

    Private Sub dgv_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles dgv.UserDeletingRow
        ' Do code below
        e.Cancel = True

        ' Did not add to the actual datasource bound object yet.
        Dim currRowIndex As Integer = Me.dgv.Rows.IndexOf(e.Row)
        Me.Delete(CType(Me.BindingSource(currRowIndex), IDatabaseObject))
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

    Private Sub dgv_RowHeightInfoNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowHeightInfoNeededEventArgs) Handles dgv.RowHeightInfoNeeded
        ' Used to change static data row heights
        If Not Me.dgv.RowTemplate Is Nothing Then
            ' Every row is held to the template height whenever that height is positive.
            If Me.dgv.RowTemplate.Height > 0 AndAlso e.Height <> Me.dgv.RowTemplate.Height Then
                e.Height = Me.dgv.RowTemplate.Height
            End If
        End If
    End Sub


    ' Remember the currently selected item as a member so that it is easier to determine if the 
    Private m_selectedObjectBeforeSort As IDatabaseObject = Nothing
    Private Sub dgv_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgv.MouseClick
        ' If the user clicks on a column header to sort the data, then the selected index property
        '    is set by the default implementation to the first row.  Need to find the currently
        '    selected row first, and then restore that selection after sorting.
        'NOTE: Sorting only occurs if the column's SortMode property is set to Automatic or Programatic (must write code in 
        '       dgv_ColumnHeaderMouseClick event and records must be sorted by the developer).  Column headers will sort 
        '       even if the property is "NotSortable" if the CanAddRows property = true.
        If Me.dgv.SelectedRows.Count > 0 Then
            ' Remember the selected row before sorting so that the row is still selected after sorting.  UI Behavior
            Me.m_selectedObjectBeforeSort = CType(Me.BindingSource(Me.dgv.SelectedRows(0).Index), IDatabaseObject)
        Else
            Me.m_selectedObjectBeforeSort = Nothing
        End If
    End Sub
    Private Sub dgv_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv.Sorted
        If Not Me.m_selectedObjectBeforeSort Is Nothing Then
            Me.SetSelected(m_selectedObjectBeforeSort)
        End If
    End Sub
    Private Sub dgv_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
        RaiseEvent CellDoubleClick(sender, e)
    End Sub
    Private Sub dgv_RowStateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowStateChangedEventArgs) Handles dgv.RowStateChanged
        RaiseEvent RowStateChanged(sender, e)
    End Sub

    Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As DataGridView.HitTestInfo
        Return Me.dgv.HitTest(x, y)
    End Function
    Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgv.SelectionChanged
        RaiseEvent SelectionChanged(sender, e)
    End Sub
End Class
