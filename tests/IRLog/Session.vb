Imports System.Reflection

' Test support for IRLog: the program's cApp signed in as Sub Main signs it in, answers to the
' dialogs the forms open, and a few rows to find.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Session
    Private m_bSignedIn As Boolean

    ''' <summary>
    ''' Does nothing: running it once makes this assembly, which embeds IRLog's config.xml, the
    ''' entry assembly of the test domain, where cApp reads its default settings.
    ''' </summary>
    Public Sub Main()
    End Sub

    ''' <summary>
    ''' IRLog's own cApp (My.GarvadorApp), signed in once per run as modMain does, with the user's
    ''' copy of the settings in a folder of this run, pointing it at the stand-in's port.
    ''' </summary>
    Public Function App() As cApp
        Dim oApp As cApp = Global.IRLog.My.GarvadorApp
        If Not m_bSignedIn Then
            AppDomain.CurrentDomain.ExecuteAssembly(GetType(Session).Assembly.Location)
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "irlog-tests-" & Guid.NewGuid().ToString("N")))
            Dim ds As New DataSet
            Using s As Stream = GetType(Session).Assembly.GetManifestResourceStream("IRLog.Tests.config.xml")
                ds.ReadXml(s, XmlReadMode.ReadSchema)
            End Using
            ds.Tables("Connection").Rows(0)("Server") = "127.0.0.1," & StandIn.Port
            Dim userConfig As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName, "config.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(userConfig))
            ds.WriteXml(userConfig, XmlWriteMode.WriteSchema)
            Assert.True(oApp.Init(True, Nothing, 0))
            m_bSignedIn = True
        End If
        Return oApp
    End Function

    ''' <summary>Calls a form's event handler as its control would.</summary>
    Public Sub Raise(target As Object, handler As String, ParamArray args() As Object)
        target.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    ''' <summary>Runs the message loop until the condition holds (False after the timeout).</summary>
    Public Function PumpUntil(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(50)
        Loop While Now < until
        Return False
    End Function

    ''' <summary>Focuses the box and types the text into it.</summary>
    Public Sub Type(box As Control, text As String)
        box.Focus()
        box.Text = text
    End Sub

    Public Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A name of letters only, which the form's title case leaves as it is.</summary>
    Public Function UniqueName(prefix As String) As String
        Return prefix & New String(Guid.NewGuid().ToString("N").Substring(0, 8).Select(Function(c) ChrW(AscW("a"c) + Convert.ToInt32(c.ToString(), 16))).ToArray())
    End Function

    Public Function UniquePhone() As String
        Return "555" & New Random().Next(1000000, 9999999).ToString()
    End Function

    ''' <summary>A person stored as the detail form stores one.</summary>
    Public Function AddPerson(firstName As String, lastName As String, Optional homePhone As String = Nothing, Optional cellPhone As String = Nothing) As cPerson
        Dim p As New cPerson(App.DataClient, App.IsReplica)
        p.FirstName = firstName
        p.LastName = lastName
        p.HomePhone = homePhone
        p.CellPhone = cellPhone
        p.ContactID = 10
        p.UserID = App.User.UserID
        p.Add()
        Return p
    End Function

    ''' <summary>An I&amp;R entry of the person on the given date.</summary>
    Public Function AddReferral(personID As Integer, requestDate As Date, notes As String) As cServiceReferral
        Dim r As New cServiceReferral(App.DataClient, App.IsReplica, App.User.UserID)
        r.PersonID = personID
        r.ServiceID = App.IandRServiceID
        r.RequestDate = requestDate
        r.Notes = notes
        r.Add()
        Return r
    End Function

    Public Function AddOrganization(name As String) As Integer
        Dim o As New cOrganization(App.DataClient, False)
        o.OrgName = name
        o.Add()
        Return o.OrganizationID
    End Function

    ''' <summary>The first value the query reads; its values go in as @p0, @p1 ...</summary>
    Public Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using conn As New SqlClient.SqlConnection("Data Source=127.0.0.1," & StandIn.Port & ";Initial Catalog=GARVADOR;User ID=sa;Password=sa")
            conn.Open()
            Using cmd As New SqlClient.SqlCommand(sql, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>The text of every part of a workbook or document.</summary>
    Public Function PackageText(fileName As String) As String
        Try
            Using zip As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(fileName)
                Return String.Concat(zip.Entries.Select(Function(e) New StreamReader(e.Open()).ReadToEnd()))
            End Using
        Catch ex As Exception
            ' Still being written.
            Return String.Empty
        End Try
    End Function
End Module

''' <summary>
''' Answers the dialogs that open while it lives, as a user would: the next answer in turn is the
''' button pressed ("Yes", "No", "OK", "Save"); a save dialog gets FileName typed first. Any other
''' dialog is declined (Cancel, No or OK). Captions holds the title of each dialog, in turn. Made
''' before the form it watches, it is disposed after it, so it also answers the form's closing.
''' </summary>
Public Class DialogAnswers
    Implements IDisposable

    Private WithEvents m_Timer As New Windows.Forms.Timer With {.Interval = 100}
    Private ReadOnly m_Answers As Queue(Of String)
    Public ReadOnly Captions As New List(Of String)
    Public Property FileName As String

    Public Sub New(ParamArray answers() As String)
        m_Answers = New Queue(Of String)(answers)
        m_Timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles m_Timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Message boxes and common dialogs are the toolkit's own forms.
            If f.Visible AndAlso f.GetType().Namespace = "System.Windows.Forms" Then
                Dim button As Button = If(m_Answers.Count > 0, FindButton(f, m_Answers.Peek()), Nothing)
                If button IsNot Nothing Then
                    m_Answers.Dequeue()
                    If FileName IsNot Nothing Then
                        For Each c As ComboBox In Controls(f).OfType(Of ComboBox)()
                            If c.Text.Contains(".") Then c.Text = FileName
                        Next
                    End If
                Else
                    ' A dialog the test did not expect is declined, so the test goes on to fail.
                    button = {"Cancel", "No", "OK"}.Select(Function(t) FindButton(f, t)).FirstOrDefault(Function(b) b IsNot Nothing)
                End If
                Captions.Add(f.Text)
                If button IsNot Nothing Then button.PerformClick() Else f.Close()
            End If
        Next
    End Sub

    Private Shared Function Controls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    Private Shared Function FindButton(f As Form, text As String) As Button
        Return Controls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
