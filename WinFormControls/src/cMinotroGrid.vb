' Turns arrow-key presses into whole-row moves in a grid bound to a DataTable: left and up step to
' the previous row, right and down to the next, within the table's rows. Each move unselects the
' old row, selects the new one and sets the current row index, then the key is returned as
' unhandled instead of reaching the base preview.
Imports System.ComponentModel.Container

Partial Public Class cMinotroGrid

    ''' <summary>
    ''' WM_KEYDOWN is the Windows key-down message; 37 to 40 are the virtual-key codes for left, up,
    ''' right and down, and the final range check relies on them being contiguous.
    ''' </summary>
    Public Const WM_KEYDOWN As Integer = &H100
    Public Const KEY_LEFT As Integer = 37
    Public Const KEY_UP As Integer = 38
    Public Const KEY_RIGHT As Integer = 39
    Public Const KEY_DOWN As Integer = 40

    ''' <summary>
    ''' Builds the grid as usual, then adds it to the given container so it is disposed along with
    ''' that container.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean

        ' Read once, so every bound check and move uses the row as it was before the key.
        Dim iCurrentRow As Integer = Me.CurrentRowIndex

        If m.Msg = WM_KEYDOWN Then

            ' Left and up need a row above; at row 0 they do nothing.
            If iCurrentRow > 0 Then
                If m.WParam.ToInt32 = KEY_LEFT Then
                    Console.WriteLine("row " & iCurrentRow & " col " & Me.CurrentCell.ColumnNumber)
                    Me.UnSelect(iCurrentRow)
                    Me.Select(iCurrentRow - 1)
                    Me.CurrentRowIndex = iCurrentRow - 1
                End If
                If m.WParam.ToInt32 = KEY_UP Then
                    Me.UnSelect(iCurrentRow)
                    Me.Select(iCurrentRow - 1)
                    Me.CurrentRowIndex = iCurrentRow - 1
                End If
            End If
            ' Expects DataSource to be a DataTable; with 5 rows the last index is 4, so right and
            ' down move only from rows 0 to 3.
            If iCurrentRow < CType(Me.DataSource, DataTable).Rows.Count - 1 Then
                If m.WParam.ToInt32 = KEY_RIGHT Then
                    Console.WriteLine("row " & iCurrentRow & " col " & Me.CurrentCell.ColumnNumber)
                    Me.UnSelect(iCurrentRow)
                    Me.Select(iCurrentRow + 1)
                    Me.CurrentRowIndex = iCurrentRow + 1
                End If
                If m.WParam.ToInt32 = KEY_DOWN Then
                    Me.UnSelect(iCurrentRow)
                    Me.Select(iCurrentRow + 1)
                    Me.CurrentRowIndex = iCurrentRow + 1
                End If

            End If

        End If

        ' The arrow keys are this grid's own row moves above, so the base does not move again.
        If m.Msg = WM_KEYDOWN AndAlso m.WParam.ToInt32 >= KEY_LEFT AndAlso m.WParam.ToInt32 <= KEY_DOWN Then Return False

        ' Non-arrow keys and other messages go to the base preview handling.
        Return MyBase.ProcessKeyPreview(m)

    End Function

End Class
