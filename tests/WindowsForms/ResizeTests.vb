Imports GARVADOR.WindowsForms

' The base form's rescaling of its children when the user resizes the window.
Public Class ResizeTests

    Private Class PanelsForm
        Inherits GARVADORForm

        Public ReadOnly Outer As New Panel With {.Size = New Size(200, 150)}
        Public ReadOnly Inner As New Panel With {.Size = New Size(100, 80)}
        Public ReadOnly Hidden As New Panel With {.Location = New Point(220, 0), .Size = New Size(100, 80)}

        Public Sub New(ByVal app As cApp)
            MyBase.New(app, Nothing)
            Me.Name = "frmPanels"
            Me.FormBorderStyle = FormBorderStyle.Sizable
            Me.Size = New Size(400, 300)
            Inner.Controls.Add(New Button)
            Outer.Controls.Add(Inner)
            Hidden.Controls.Add(New Label)
            Me.Controls.Add(Outer)
            Me.Controls.Add(Hidden)
        End Sub

        Public Sub ActivateAsAWindowManagerWould()
            OnActivated(EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub ResizingKeepsEachContainerShownOrHiddenAsItWas()
        Dim app As cApp = TestApp.NewApp()
        app.GetSettings()
        app.Defaults("ResizeControls") = True
        app.DefaultFormSizes("frmPanels") = New Size(400, 300)
        Dim innerShown, hiddenShown As Boolean
        Dim innerWidth As Integer

        TestApp.WithWindows(
            Sub()
                Using f As New PanelsForm(app)
                    f.Show()
                    f.ActivateAsAWindowManagerWould()
                    f.Hidden.Visible = False
                    f.Size = New Size(800, 600)
                    Dim until As Date = Now.AddSeconds(5)
                    Do Until f.Inner.Width <> 100 OrElse Now > until
                        Application.DoEvents()
                    Loop
                    innerWidth = f.Inner.Width
                    innerShown = f.Inner.Visible
                    hiddenShown = f.Hidden.Visible
                End Using
            End Sub)

        Assert.NotEqual(100, innerWidth)
        Assert.True(innerShown)
        Assert.False(hiddenShown)
    End Sub

End Class
