<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: answers the next modal window of type T that opens, from a timer that runs inside
''' that window's message loop.
''' </summary>
Public Module Dialogs
    Public Sub AnswerNext(Of T As Form)(ByVal answer As Action(Of T), Optional ByVal which As Func(Of T, Boolean) = Nothing)
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (which Is Nothing OrElse which(x)))
                                 If f Is Nothing Then Return
                                 tmr.Stop()
                                 tmr.Dispose()
                                 Try
                                     answer(f)
                                 Catch ex As Exception
                                     ' Closing the window lets the test go on and fail instead of waiting.
                                     Console.Error.WriteLine(ex)
                                     f.Close()
                                 End Try
                             End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' Clicks the button with the given text in the next message box (MessageBox.Show).
    ''' </summary>
    Public Sub AnswerMessageBox(ByVal button As String)
        AnswerNext(Of Form)(Sub(m) Find(Of Button)(m, Function(b) b.Text.Replace("&", "") = button).PerformClick(),
                            Function(m) m.GetType().Name = "MessageBoxForm")
    End Sub

    ''' <summary>
    ''' The first control of type C inside the parent, searched in depth.
    ''' </summary>
    Public Function Find(Of C As Control)(ByVal parent As Control, Optional ByVal predicate As Func(Of C, Boolean) = Nothing) As C
        For Each child As Control In parent.Controls
            Dim hit As C = TryCast(child, C)
            If hit IsNot Nothing AndAlso (predicate Is Nothing OrElse predicate(hit)) Then Return hit
            hit = Find(Of C)(child, predicate)
            If hit IsNot Nothing Then Return hit
        Next
        Return Nothing
    End Function
End Module
