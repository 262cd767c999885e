Option Explicit On
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' DataGridViewNumberTextCell is a text cell that performs numeric text match validation
''' </summary>
Public Class DataGridViewNumberTextCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' The EditType property returns the Type of the cell's editing control
    ''' </summary>
    ''' <value>Type</value>
    Overrides ReadOnly Property EditType() As Type
        Get
            ' The grid creates and reuses this control type whenever a cell of this class enters
            ' edit mode.
            Return GetType(NumericTextEditingControl)
        End Get
    End Property


    ''' <summary>
    ''' The InitializeEditingControl method initializes textbox the cell's editing control
    ''' </summary>
    ''' <param name="rowIndex">Row index</param>
    ''' <param name="initialFormattedValue">Initial formatted value</param>
    ''' <param name="dataGridViewCellStyle">The cell's style information</param>
    Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, _
             ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        Dim dataGridViewEditingPanel As Control = DataGridView.EditingControl
        ' A value that is not numeric, such as leftover text, is replaced by Nothing. The editor
        ' then opens blank rather than showing text it could never accept.
        If IsNumeric(initialFormattedValue) Then
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Else
            MyBase.InitializeEditingControl(rowIndex, Nothing, dataGridViewCellStyle)
        End If
    End Sub

    ''' <summary>
    ''' Set the cell value
    ''' </summary>
    ''' <param name="rowIndex">Row index</param>
    ''' <param name="value">Value</param>
    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
        ' IsNumeric accepts numbers and numeric strings such as "-3" or "12.5", and these are
        ' stored as given.
        If IsNumeric(value) Then
            Return MyBase.SetValue(rowIndex, value)
        ElseIf Object.Equals(Me.Style.NullValue, value) OrElse Object.Equals(Me.Style.DataSourceNullValue, value) Then
            ' When the user clears the cell, the value matches the style's NullValue. It is stored
            ' as DataSourceNullValue so the bound source receives its own empty representation
            ' rather than the display text.
            Return MyBase.SetValue(rowIndex, Me.Style.DataSourceNullValue)
        Else
            ' Any other value is rejected. The base setter is never called, so the previous value
            ' stays in the cell.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Paint the cell value 
    ''' </summary>
    ''' <param name="graphics">The Graphics used to paint the DataGridViewCell.</param>
    ''' <param name="clipBounds">The portion of the cell that needs to be painted.</param>
    ''' <param name="cellBounds">The cell bounds</param>
    ''' <param name="rowIndex">The row index of the cell to paint.</param>
    ''' <param name="cellState">A bitwise combination of DataGridViewElementState values that specifies the cell state.</param>
    ''' <param name="value">The data of the DataGridViewCell to paint.</param>
    ''' <param name="formattedValue">The Object to paint as the DataGridViewCell contents</param>
    ''' <param name="errorText">An error message that is associated with the cell. </param>
    ''' <param name="cellStyle">A DataGridViewCellStyle that contains formatting and style information about the cell.</param>
    ''' <param name="advancedBorderStyle">A DataGridViewAdvancedBorderStyle that contains formatting information for the cell.</param>
    ''' <param name="paintParts">A bitwise combination of DataGridViewPaintParts values that specifies which parts of the cell need to be painted.</param>
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As Drawing.Rectangle, ByVal cellBounds As Drawing.Rectangle, _
      ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, _
      ByVal value As System.Object, ByVal formattedValue As System.Object, _
      ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, _
      ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, _
      ByVal paintParts As DataGridViewPaintParts)
        Dim cellFormattedValue As Object = formattedValue
        ' Only the displayed text is blanked here. The underlying value is passed to the base
        ' unchanged, so data is never altered by painting.
        If Not IsNumeric(formattedValue) Then
            cellFormattedValue = Nothing
        End If
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
         value, cellFormattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

    End Sub
End Class
