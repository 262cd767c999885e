Imports fenvibex.DataTools
Imports GARVADOR.WindowsForms

' The base form every screen inherits, the spell check through Word, and UpdateDb's structure
' upgrades on the SQL Server path.
Public Class FormAndSchemaTests

    ''' <summary>
    ''' The name frmSized is the key the base form uses in DefaultFormSizes to restore and save this
    ''' form's size.
    ''' </summary>
    Private Class SizedForm
        Inherits GARVADORForm

        Public Sub New(ByVal app As cApp)
            MyBase.New(app, Nothing)
            Me.Name = "frmSized"
            Me.FormBorderStyle = FormBorderStyle.Sizable
        End Sub

        ''' <summary>
        ''' Xvfb runs no window manager, so nothing activates a window: this does as one would.
        ''' </summary>
        Public Sub ActivateAsAWindowManagerWould()
            ' OnActivated is raised directly, so the size is restored when this method is called.
            OnActivated(EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' The saved 500 by 400 is applied on activation, and the resize to 520 by 410 is written back
    ''' to DefaultFormSizes.
    ''' </summary>
    <Fact>
    Public Sub BaseFormRestoresTheSavedSizeAndSavesANewOne()
        Dim app As cApp = TestApp.NewApp()
        app.GetSettings()
        app.DefaultFormSizes("frmSized") = New Size(500, 400)
        Dim restored As Size
        Dim saved As Object = Nothing

        TestApp.WithWindows(
            Sub()
                Using f As New SizedForm(app)
                    f.Show()
                    f.ActivateAsAWindowManagerWould()
                    restored = f.Size
                    ' The new size arrives through the window system's resize event.
                    f.Size = New Size(520, 410)
                    Dim until As Date = Now.AddSeconds(5)
                    ' The loop polls, running DoEvents, until the stored size changes or 5 seconds
                    ' pass. If the size never changes, the old value is read and the assert fails.
                    Do Until app.DefaultFormSizes("frmSized") <> restored OrElse Now > until
                        Application.DoEvents()
                    Loop
                    saved = app.DefaultFormSizes("frmSized")
                End Using
            End Sub)

        Assert.Equal(New Size(500, 400), restored)
        Assert.Equal(New Size(520, 410), saved)
    End Sub

    ' The base form's rescaling of its children when the user resizes the window.
    Private Class PanelsForm
        Inherits SizedForm

        ''' <summary>
        ''' Inner sits inside Outer, and Hidden is a separate panel 220 pixels to the right; each
        ''' holds a child control.
        ''' </summary>
        Public ReadOnly Outer As New Panel With {.Size = New Size(200, 150)}
        Public ReadOnly Inner As New Panel With {.Size = New Size(100, 80)}
        Public ReadOnly Hidden As New Panel With {.Location = New Point(220, 0), .Size = New Size(100, 80)}

        Public Sub New(ByVal app As cApp)
            MyBase.New(app)
            Me.Name = "frmPanels"
            ' The starting 400 by 300 matches the saved size set in the test, so activation leaves
            ' the form at that size.
            Me.Size = New Size(400, 300)
            Inner.Controls.Add(New Button)
            Outer.Controls.Add(Inner)
            Hidden.Controls.Add(New Label)
            Me.Controls.Add(Outer)
            Me.Controls.Add(Hidden)
        End Sub
    End Class

    ''' <summary>
    ''' With ResizeControls on, doubling the form to 800 by 600 rescales the nested Inner panel.
    ''' Inner stays visible, and Hidden, hidden before the resize, stays hidden.
    ''' </summary>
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
                    ' The loop waits up to 5 seconds for Inner's width to move away from its
                    ' starting 100.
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

    <Fact>
    Public Sub SpellCheckReturnsTheTextWordCorrected()
        Dim app As cApp = TestApp.NewApp()
        Dim result As String = Nothing

        ' SpellCheck returns the text with the misspelt word replaced.
        TestApp.WithWindows(Sub() result = app.SpellCheck("We recieved the letter"))

        Assert.Equal("We received the letter", result)
    End Sub

    Private Shared Function Count(ByVal sql As String) As Integer
        ' The scalar result is converted to Integer for the COUNT queries below.
        Return CInt(StandIn.NewClient().ExecuteScalar(sql))
    End Function

    ''' <summary>
    ''' Connected, with UpdateDb's saved schema reset, after the given table is dropped.
    ''' </summary>
    Private Shared Function AppWithout(ByVal table As String) As cApp
        Dim dc As CDataClient = StandIn.NewClient()
        ' The table is dropped only when the schema lists it. The quoted name is used in the
        ' filter, and the bracketed name in the SQL, because the names contain spaces.
        If dc.GetSchema().Select("TABLE_NAME = " & CDataClientBase.Quote(table)).Length > 0 Then dc.ExecuteNonQuery("DROP TABLE [" & table & "]")
        ' The app is connected only after the drop, so it starts from the state without that
        ' table.
        Dim app As cApp = TestApp.StandInApp()
        app.GetSettings()
        Assert.True(app.SetupDataClient(Nothing, 0, False, True))
        Return app
    End Function

    <SqlFact>
    Public Sub AddAccessCategoriesCreatesTheTableOnce()
        Dim app As cApp = AppWithout("Access Categories")

        ' The second call must add nothing: 3 rows afterwards rather than 6.
        UpdateDb.AddAccessCategories(app)
        UpdateDb.AddAccessCategories(app)

        Assert.Equal(3, Count("SELECT COUNT(*) FROM [Access Categories]"))
        Assert.Equal("Health Care Services", StandIn.NewClient().ExecuteScalar("SELECT [Description] FROM [Access Categories] WHERE AccessCode = 2"))
        ' The restriction array gives catalog, schema, table and column, so a single row means the
        ' junction table has exactly one AccessCode column.
        Assert.Single(app.DataClient.GetSchema("Columns", New String() {Nothing, Nothing, "People-Services-Referrals Junction", "AccessCode"}).Rows)
    End Sub

    <SqlFact>
    Public Sub AddGenderTableCreatesOneRowPerGender()
        Dim app As cApp = AppWithout("Gender Codes")

        UpdateDb.AddGenderTable(app)
        ' Calling AddGenderTable twice still leaves 5 rows, with GenderID 1 described as Female.
        UpdateDb.AddGenderTable(app)

        Assert.Equal(5, Count("SELECT COUNT(*) FROM [Gender Codes]"))
        Assert.Equal("Female", StandIn.NewClient().ExecuteScalar("SELECT [Description] FROM [Gender Codes] WHERE GenderID = 1"))
    End Sub

End Class
