Partial Class ExplorerTreeView

    '
    'Control overrides dispose to clean up the component list.
    '
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '
    'Required by the Control Designer
    '
    Private components As System.ComponentModel.IContainer

    '
    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    '
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
