Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' This implements a method of forcing the Show method of the FileDialog to use the STA threading model.
''' The controls implement STA threading, so unless a thread is created to call them the UI will crash. 
''' That thread must use the STA apartment state.
''' </summary>
''' <remarks></remarks>
Public Module STAShowDialogModule
    Private Class DialogState
        Public parent As Form
        Public result As DialogResult
        Public dialog As FileDialog

        Public Sub ThreadProcShowDialog()
            result = dialog.ShowDialog(parent)
        End Sub
    End Class

    ''' <summary>
    ''' Shows the dialog on a new STA thread and blocks the caller until it closes. The result is
    ''' read only after Join, so it is never read while the dialog is open.
    ''' </summary>
    Public Function STAShowDialog(ByVal dlg As FileDialog, Optional ByVal parentForm As Form = Nothing) As DialogResult
        Dim state = New DialogState()
        state.dialog = dlg
        state.parent = parentForm

        Dim t As Thread = New Thread(New ThreadStart(AddressOf state.ThreadProcShowDialog))
        ' The apartment state has to be set before Start. It cannot be changed once the thread is
        ' running.
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()

        Return state.result
    End Function

End Module
