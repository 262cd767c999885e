' A PasswordTextBox made usable as a DataGridView cell editor through IDataGridViewEditingControl.
' The formatted-value members read and write a private text field, not the box's displayed text.
' When the password changes, the handler copies the text into that field and writes it straight
' into the grid's current cell value. It then marks the cell dirty, so the cell's value follows
' each edit before the edit is committed.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports fenvibex.DataTools

Class PasswordEditingControl
    Inherits PasswordTextBox
    Implements IDataGridViewEditingControl

    Private m_nRowIndex As Integer

    ''' <summary>
    ''' Reads return an empty string until the grid sets a value or OnPasswordChanged copies text
    ''' in.
    ''' </summary>
    Private m_formattedText As String = ""
    Private m_DataGridView As DataGridView
    Private m_bValueChanged As Boolean = False

    Public Sub New( )

        MyBase.New( )

    End Sub

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Font = dataGridViewCellStyle.Font
        ForeColor = dataGridViewCellStyle.ForeColor
        BackColor = dataGridViewCellStyle.BackColor
    End Sub

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return m_DataGridView
        End Get
        Set(value As DataGridView)
            m_DataGridView = value
        End Set
    End Property

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return m_formattedText
        End Get
        Set(value As Object)
            ' Only the stored field changes; the text shown in the box is left as it is.
            m_formattedText = value
        End Set
    End Property

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return m_nRowIndex
        End Get
        Set(value As Integer)
            m_nRowIndex = value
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

    Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' No key is always claimed; every key goes to the box only when the grid does not want it.
        Return Not dataGridViewWantsInputKey
    End Function

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursor
        End Get
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return EditingControlFormattedValue
    End Function

    ''' <summary>
    ''' Entering edit mode does not change the selection or caret.
    ''' </summary>
    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Needs the grid to have set EditingControlDataGridView; the text goes to both the formatted
    ''' value and the cell itself, then the cell is marked dirty.
    ''' </summary>
    Protected Sub OnPasswordChanged(sender As Object) Handles MyBase.PasswordChanged
        m_bValueChanged = True
        EditingControlFormattedValue = Me.Text
        EditingControlDataGridView.CurrentCell.Value = Me.Text
        EditingControlDataGridView.NotifyCurrentCellDirty(True)

    End Sub
End Class
