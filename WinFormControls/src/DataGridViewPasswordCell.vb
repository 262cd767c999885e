' A grid text cell whose content stays hidden. Painting replaces the text with the same number of
' mask characters, and copying the cell to the clipboard gives nothing. Editing goes through a
' PasswordEditingControl. The constructors choose the mask character, an encryption flag and a
' provider. InitializeEditingControl resets a reused editing control before the base setup, then
' applies the cell's colors and font to it.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports fenvibex.DataTools

Public Class DataGridViewPasswordCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' This is the mask character unless the PasswordChar constructor supplies another.
    ''' </summary>
    Private m_cPasswordChar As Char = PasswordTextBox.DefaultPasswordChar
    Private m_bEncrypted As Boolean = False
    ''' <summary>
    ''' Every constructor's provider defaults to Rijndael (the AES cipher).
    ''' </summary>
    Private m_EncryptionProvider As CSecurity.SymmectricProviders = CSecurity.SymmectricProviders.Rijndael

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(PasswordChar As Char)
        MyBase.New
        m_cPasswordChar = PasswordChar
    End Sub

    Public Sub New(isEncrypted As Boolean, Optional encryptionProvider As CSecurity.SymmectricProviders = CSecurity.SymmectricProviders.Rijndael)
        MyBase.New
        m_bEncrypted = isEncrypted
        m_EncryptionProvider = encryptionProvider
    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(PasswordEditingControl)
        End Get
    End Property

    ''' <summary>
    ''' Returning Nothing keeps this cell's value out of any copy of the selected cells.
    ''' </summary>
    Protected Overrides Function GetClipboardContent(rowIndex As Integer, firstCell As Boolean, lastCell As Boolean, inFirstRow As Boolean, inLastRow As Boolean, format As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)
        ' The grid may reuse an editing control from an earlier edit; if that control already
        ' holds a value, Reset runs on it before the base call loads this cell's value.
        Dim ctl As PasswordEditingControl = TryCast(Me.DataGridView.EditingControl, PasswordEditingControl)
        If ctl IsNot Nothing AndAlso ctl.ValueInitialized Then
            ctl.Reset
        End If

        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        ' The control is looked up again because the first lookup may have found none; TryCast
        ' gives Nothing for any other control type, and the styling is then skipped.
        ctl = TryCast(Me.DataGridView.EditingControl, PasswordEditingControl)
        If ctl IsNot Nothing Then
            ctl.BorderStyle = BorderStyle.None
            ctl.BackColor = Style.BackColor
            ctl.Font = Style.Font
            ctl.ForeColor = Style.ForeColor
        End If
    End Sub

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
        ' Only the displayed text is replaced, and the real value is still passed on; for example,
        ' "secret" paints as six mask characters, and Nothing or DBNull becomes an empty string
        ' and paints nothing.
        Dim pFormattedValue = "".PadRight(Convert.ToString(value).Length, m_cPasswordChar)
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, pFormattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
    End Sub

End Class
