' A DateTimePicker that a DataGridView can host as a cell editor through
' IDataGridViewEditingControl. The grid sets its row index and owner grid. It reads the edit
' through the formatted-value members, which render Value according to Format, and writes text
' back by parsing it. Each value change sets the value-changed flag and marks the grid's current
' cell dirty. Arrow and navigation keys stay with the picker, while Tab and Enter move focus to
' the grid before normal key processing.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports fenvibex.DataTools

Class DateTimePickerEditingControl
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl

    Private m_nRowIndex As Integer
    Private m_DataGridView As DataGridView
    Private m_bValueChanged As Boolean = False

    ''' <summary>
    ''' The default is the "d" standard pattern (short date) in Custom mode; the owning cell's
    ''' InitializeEditingControl replaces CustomFormat with the cell's format.
    ''' </summary>
    Public Sub New( )
        CustomFormat = "d"
        Format = System.Windows.Forms.DateTimePickerFormat.Custom
    End Sub

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return m_nRowIndex
        End Get
        Set(value As Integer)
            m_nRowIndex = value
        End Set
    End Property

    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property


    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get

            ' Long gives the long date, Time gives the short time, Custom applies CustomFormat,
            ' and any other format gives the short date; with CustomFormat "d" the Custom branch
            ' matches the short date of the current culture.
            Select Case Format

                Case System.Windows.Forms.DateTimePickerFormat.Long

                    Return Value.ToLongDateString( )

                Case System.Windows.Forms.DateTimePickerFormat.Time

                    Return Value.ToShortTimeString( )

                Case System.Windows.Forms.DateTimePickerFormat.Custom
                    Return Value.ToString(CustomFormat)

                Case Else

                    Return Value.ToShortDateString( )

            End Select

        End Get
        Set(value As Object)

            ' Only strings are applied and other types are ignored; DateTime.Parse throws
            ' FormatException for text it cannot read.
            If TypeOf value Is String Then

                Me.Value = DateTime.Parse(Convert.ToString(value))

            End If

        End Set
    End Property

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return m_DataGridView
        End Get
        Set(value As DataGridView)
            m_DataGridView = value
        End Set
    End Property

    Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return m_bValueChanged
        End Get
        Set(value As Boolean)
            m_bValueChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursor
        End Get
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return EditingControlFormattedValue
    End Function

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl

        Font = dataGridViewCellStyle.Font
        ForeColor = dataGridViewCellStyle.ForeColor
        BackColor = dataGridViewCellStyle.BackColor
        ' The drop-down calendar uses the same colors as the cell.
        CalendarForeColor = dataGridViewCellStyle.ForeColor
        CalendarMonthBackground = dataGridViewCellStyle.BackColor

    End Sub

    Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey

        ' Masking with KeyCode removes modifiers, so Shift+Left is treated as Left. Navigation
        ' keys always stay with the picker so the user can move between date parts; other keys go
        ' to it only when the grid does not want them.
        Select Case keyData And Keys.KeyCode

            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.[End], Keys.PageDown, Keys.PageUp
                Return True

            Case Else
                Return Not dataGridViewWantsInputKey

        End Select

    End Function

    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        If selectAll Then

            ' Select all the text
            RecreateHandle()

        End If
    End Sub

    Protected Overrides Sub OnValueChanged(e As System.EventArgs)
        ' Notify the DataGridView that the contents of the cell have changed.
        m_bValueChanged = True
        ' The grid must have set EditingControlDataGridView before any value change reaches this
        ' line.
        EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean

        ' As the user presses the TAB or RETURN key, the DataGridView 
        ' should gain control of those keys.
        Select Case (keyData And Keys.KeyCode)

            ' These keys, and Escape below, change nothing here and go on to the base handling.
            Case Keys.[End], Keys.[Home], Keys.Left, Keys.PageUp, Keys.PageDown, Keys.Right
                Exit Select

            Case Keys.Up
                Exit Select

            Case Keys.Down
                Exit Select

            ' Focus moves to the grid, but the key still reaches the base ProcessCmdKey, because
            ' no branch returns early.
            Case Keys.Tab
                ' Move focus to the DataGridView
                m_DataGridView.Focus( )

            Case Keys.Enter
                ' Move focus to the DataGridView
                m_DataGridView.Focus( )

            Case Keys.Escape
                Exit Select

        End Select

        ' Every key reaches this line whichever branch ran, so the picker's own command-key
        ' handling always runs.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
