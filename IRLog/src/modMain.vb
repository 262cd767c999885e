' Starts the application by hooking unhandled exceptions and enabling visual styles. It then
' initializes the shared app object, shows the main form modally and saves settings after it
' closes. Any failure is shown in a modal error dialog.
Imports GARVADOR.WindowsForms

Module modMain
    ''' <summary>
    ''' The main entry point for the application.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        Try
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
            Application.EnableVisualStyles()
            ' Settings are saved only when Init returns True, and only after the main form closes.
            If My.GarvadorApp.Init(True, Nothing, 0) Then
                Dim frmIRLog As New frmIRLog_i(My.GarvadorApp)
                frmIRLog.ShowDialog()
                My.GarvadorApp.SaveSettings()
            End If
        Catch ex As Exception
            DoException(ex)
        End Try
    End Sub

    Public Sub DoException(ByVal ex As Exception)
        Using DoError As New GARVADOR.WindowsForms.frmError(ex, "E&xit")
            DoError.ShowDialog()
        End Using
    End Sub

    Public Sub OnUnhandledException(sender As Object, e As System.UnhandledExceptionEventArgs)
        If e.ExceptionObject IsNot Nothing Then
            Try
                ' If the object is not an Exception, DirectCast throws. The nested catch swallows
                ' that, as well as any failure of the error dialog.
                DoException(DirectCast(e.ExceptionObject, Exception))
            Catch exNested As Exception
                'do nothing
            End Try
        End If
    End Sub

End Module
