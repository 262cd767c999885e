Imports System.ComponentModel

''' <summary>
''' The commit of a cell turns the text in its editor back into a value: the cell style's NullValue
''' into its DataSourceNullValue, and in a combo cell the text of a list item into that item's
''' value. Mono's DataGridView parses the text itself into the column's type instead, so "" or
''' "Tacoma Food Bank" fails to commit into an Int32 column and reaches the grid's DataError
''' handler, which stores the value through StoreParsedValue.
''' </summary>
Friend Module GridCellCommit

    ''' <summary>
    ''' For a commit error on the cell being edited whose text is the NullValue or, in a combo cell,
    ''' names a list item: that value is stored, the edit ended and True returned. Any other error
    ''' returns False and is left to the grid.
    ''' </summary>
    Friend Function StoreParsedValue(ByVal dgv As DataGridView, ByVal e As DataGridViewDataErrorEventArgs) As Boolean
        Dim cell As DataGridViewCell = dgv.CurrentCell
        If cell Is Nothing OrElse dgv.EditingControl Is Nothing OrElse Not cell.IsInEditMode OrElse _
           cell.ColumnIndex <> e.ColumnIndex OrElse cell.RowIndex <> e.RowIndex Then Return False

        Dim text As String = dgv.EditingControl.Text
        Dim value As Object
        If text = Convert.ToString(cell.InheritedStyle.NullValue) Then
            value = cell.InheritedStyle.DataSourceNullValue
        Else
            Dim cbo As ComboBox = TryCast(dgv.EditingControl, ComboBox)
            If cbo Is Nothing OrElse cbo.FindStringExact(text) < 0 Then Return False
            value = cbo.Items(cbo.FindStringExact(text))
            If Not String.IsNullOrEmpty(cbo.ValueMember) Then value = TypeDescriptor.GetProperties(value)(cbo.ValueMember).GetValue(value)
        End If

        dgv.CancelEdit()
        cell.Value = value
        e.ThrowException = False
        Return True
    End Function

End Module
