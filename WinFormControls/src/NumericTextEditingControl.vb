Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' NumericTextEditingControl is the text editing control for the DataGridViewNumberTextCell
''' </summary>
Public Class NumericTextEditingControl
    Inherits txtNumericInput
    Implements IDataGridViewEditingControl

#Region "Member Variables"
    ''' <summary>
    ''' These fields back the IDataGridViewEditingControl properties. The grid sets and reads them
    ''' while the cell is being edited.
    ''' </summary>
    Private m_nRowIndex As Integer
    Private m_formattedText As String = ""
    Private m_DataGridView As DataGridView
    Private m_bValueChanged As Boolean = False
#End Region

#Region "Editing"
    ''' <summary>
    ''' Put the display settigns into the editing control when the cell enters edit mode
    ''' </summary>
    ''' <param name="dataGridViewCellStyle">Cell style</param>
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
    End Sub
    ''' <summary>
    ''' Get/Set the editing control dataview
    ''' </summary>
    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return m_DataGridView
        End Get
        Set(ByVal value As DataGridView)
            m_DataGridView = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the editing control formatted value
    ''' </summary>
    ''' <value>Object</value>
    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return m_formattedText
        End Get
        Set(ByVal value As Object)
            ' CStr converts whatever the grid assigns, so a non-string formatted value becomes
            ' text here.
            m_formattedText = CStr(value)
        End Set
    End Property

    ''' <summary>
    ''' Get/Set the row-index location of the cell in the grid
    ''' </summary>
    ''' <value>Integer</value>
    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return m_nRowIndex
        End Get
        Set(ByVal value As Integer)
            m_nRowIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set whether or not the editing control value is changed
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return m_bValueChanged
        End Get
        Set(ByVal value As Boolean)
            m_bValueChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Can a key event be introduced into the editing control
    ''' </summary>
    ''' <param name="keyData">Keys</param>
    ''' <param name="dataGridViewWantsInputKey">Can the grid key event be introduced?</param>
    ''' <returns>Boolean</returns>
    Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' The control claims a key only when the grid does not want it. Keys the grid asks for,
        ' such as navigation keys, always go to the grid, and everything else goes to the text
        ' box.
        Return Not dataGridViewWantsInputKey
    End Function

    ''' <summary>
    ''' Get permission to show the cursor of the editing control
    ''' </summary>
    ''' <returns>Cursor</returns>
    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Me.Cursor
        End Get
    End Property

    ''' <summary>
    ''' Get/Set the formatted value of the editing panel contents
    ''' </summary>
    ''' <param name="context">The data grid view data error context</param>
    ''' <returns>Object</returns>
    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        ' This returns the last text accepted by OnChanged, not necessarily the current Text. If
        ' the user types a partial entry that is not yet a number, the grid commits the last valid
        ' value.
        Return EditingControlFormattedValue
    End Function

    ''' <summary>
    ''' Prepare the editing control for editing
    ''' </summary>
    ''' <param name="selectAll">Select all when entering edit mode?</param>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    ''' <summary>
    ''' Does the editing control position change when the editing control value is changed
    ''' </summary>
    ''' <value>Boolean</value>
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' A value change never moves or resizes the editing control.
            Return False
        End Get
    End Property

#End Region

#Region "Events"
    ''' <summary>
    ''' OnChanged event is raised whenever the user enters valid data
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">Event Arguements</param>
    Protected Sub OnChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        'If the content is a NULL value or the current value is numeric then set the value
        If IsNumeric(Me.Text) OrElse _
           (Me.EditingControlDataGridView.DefaultCellStyle.IsNullValueDefault AndAlso _
            Me.EditingControlDataGridView.DefaultCellStyle.NullValue.Equals(Me.Text)) Then

            ' These steps run only for accepted text, and their order matters. The flag and
            ' formatted value are set first, then the cell is written, and the grid is told last.
            ' Without that order, the grid could see a dirty cell whose committed text is stale.
            m_bValueChanged = True
            EditingControlFormattedValue = MyBase.Text
            ' Parsing the text through the cell stores cleared text equal to the null value as
            ' DataSourceNullValue and converts numeric text to the cell's value type.
            Try
                EditingControlDataGridView.CurrentCell.Value = EditingControlDataGridView.CurrentCell.ParseFormattedValue(MyBase.Text, EditingControlDataGridView.CurrentCell.InheritedStyle, Nothing, Nothing)
            Catch ex As Exception
                ' Text the value type cannot take, such as "1." for an Integer, is left to the
                ' grid, which raises DataError for it when the edit is committed.
            End Try
            ' Marking the cell dirty makes the grid treat the edit as pending, so it is committed
            ' when the cell is left.
            EditingControlDataGridView.NotifyCurrentCellDirty(True)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Initialize the NumericTextEditingControl
    ''' </summary>
    Sub New()
        MyBase.New()
        ' Negative entries are allowed in this editor.
        AllowNegative = True
    End Sub
End Class
