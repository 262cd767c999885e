' A grid text cell that edits DateTime values through a DateTimePickerEditingControl. The cell's
' Style.Format is used both as the grid's display format and as the picker's CustomFormat. A flag
' set at construction chooses spin buttons instead of the drop-down calendar. When editing starts,
' InitializeEditingControl copies the style and format onto the picker and loads the cell's value
' into it, using the current time when the value is missing or cannot be read as a date.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports fenvibex.DataTools

Public Class DataGridViewDateTimePickerCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' When True, the picker shows spin buttons instead of a drop-down calendar; it is False unless
    ''' the second constructor sets it.
    ''' </summary>
    Private m_bShowUpDown As Boolean = False

    Public Sub New( )
        MyBase.New( )
        ' Without a format argument, the format string is the current culture's short date
        ' pattern. The same string is the grid's display format and the picker's CustomFormat.
        Style.Format = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Sub

    Public Sub New(dateFormat As String, Optional showUpDown As Boolean = False)
        MyBase.New( )
        Style.Format = dateFormat
        m_bShowUpDown = showUpDown
    End Sub

    Public Overrides ReadOnly Property EditType( ) As Type
        Get
            Return GetType(DateTimePickerEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType( ) As Type
        Get
            Return GetType(DateTime)
        End Get
    End Property

    ''' <summary>
    ''' New rows start with the current date and time, not an empty value.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultNewRowValue( ) As Object
        Get
            Return DateTime.Now
        End Get
    End Property

    Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)

        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The grid builds its editing control from EditType, so this cast holds; any other editing
        ' control would throw InvalidCastException here.
        Dim ctl As DateTimePickerEditingControl = DirectCast(DataGridView.EditingControl, DateTimePickerEditingControl)

        ctl.BackColor = Style.BackColor
        ctl.Font = Style.Font
        ctl.ForeColor = Style.ForeColor
        ' Custom mode makes the picker show text in the cell's own format; for example, with
        ' "yyyy-MM-dd" it shows a four-digit year, then month and day.
        ctl.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        ctl.CustomFormat = Style.Format
        ctl.ShowUpDown = m_bShowUpDown

        Dim vTmp As Object
        ' A RowIndex of -1 marks a shared cell whose Value cannot be read, so the value is taken
        ' from the grid's current cell.
        If Me.RowIndex > -1 Then
            vTmp = Value
        Else
            vTmp = Me.DataGridView.CurrentCell.Value
        End If

        Dim _dateTime As DateTime
        Dim currentDateTime As DateTime

        ' The value is turned into text and parsed again; DBNull, Nothing or text that TryParse
        ' rejects all give DateTime.Now, so the picker always gets a date.
        If Not IsDBNull(vTmp) AndAlso vTmp <> Nothing AndAlso DateTime.TryParse(vTmp.ToString, _dateTime) Then
            currentDateTime = _dateTime
        Else
            currentDateTime = DateTime.Now
        End If

        ctl.Value = currentDateTime

    End Sub

End Class
