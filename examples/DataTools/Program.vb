Imports fenvibex.DataTools

' An example of fenvibex.DataTools' public calls that no program of the suite reaches:
' the text, fixed-width, delimited and XML file classes, the string, math and XML helpers, and,
' when their servers are given, ClassBuilder on the SQL Server stand-in, the ODBC client and CWebMail.
' Usage: DataTools.Example.exe [sql=PORT] [odbc=DSN] [mail]   (examples/DataTools/run.sh starts them)
Module Program

    Sub Main(ByVal args() As String)
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "datatools-example")).FullName

        ' A delimited file written and read back.
        Dim csv As New CDelimitedFile(Path.Combine(dir, "people.csv"))
        csv.AddRow("Ann,Smith,5551234567")
        csv.AddRow("Bob,Jones,5557654")
        csv.WriteFile(True)
        Dim readBack As New CDelimitedFile(Path.Combine(dir, "people.csv"))
        readBack.ReadFile(Environment.NewLine) ' lines end as WriteFile wrote them
        For Each row As DataRow In readBack.CopyTable().Rows
            Console.WriteLine("delimited: {0} -> {1}", FormatName(row(0), row(1), True), PhoneNumber(CStr(row(2))))
        Next

        ' A fixed-width file.
        Using s As New MemoryStream(Text.Encoding.ASCII.GetBytes("0001Ann  " & vbNewLine & "0002Bob  "))
            For Each row As DataRow In CFixedWidthFile.FromStream("ids.txt", s, New Integer() {4, 5}).CopyTable().Rows
                Console.WriteLine("fixed width: id {0}, name {1}", row(0), CStr(row(1)).Trim())
            Next
        End Using

        ' XML: a document written with its declaration, then searched.
        Dim doc As New XDocument(New XElement("Sites", New XElement("Site", New XAttribute("ID", "101"), New XElement("Name", "North"))))
        Dim xml As String = XmlExtensions.ToStringWithDeclaration(doc)
        Console.WriteLine("xml: " & xml.Split(CChar(vbLf))(0).Trim())
        Dim x As New Xml.XmlDocument()
        x.LoadXml(xml)
        Dim site As Xml.XmlNode = CXmlFile.GetNodeWithAttribute(x.DocumentElement, "ID", "101")
        Console.WriteLine("xml: site 101 is " & CXmlFile.GetNodeByName(site, "Name").InnerText)

        ' String and math helpers.
        Console.WriteLine("strings: " & WrapString("one two three four five", 2).Replace(Environment.NewLine, " / "))
        Console.WriteLine("math: RoundTen(44.9) = {0}, StdDev(2,4,4,4,5,5,7,9) = {1}", RoundTen(44.9D), StdDev(New Decimal() {2, 4, 4, 4, 5, 5, 7, 9}))

        ' ClassBuilder writes a table class from the SQL Server stand-in's schema.
        Dim sqlPort As String = Arg(args, "sql=")
        If sqlPort IsNot Nothing Then
            Dim dc As New CDataClient("127.0.0.1," & sqlPort, "GARVADOR", "sa", "sa", Nothing)
            Dim builder As New ClassBuilder(dc, dir)
            builder.BuildClassFromTable("Letters", "cLetter", False)
            Console.WriteLine("class builder: wrote {0} lines to cLetter.vb", File.ReadAllLines(Path.Combine(dir, "cLetter.vb")).Length)
        End If

        ' The ODBC client reads through a DSN.
        Dim dsn As String = Arg(args, "odbc=")
        If dsn IsNot Nothing Then
            Dim odbc As New CODBCDataClient(dsn, "", "")
            Console.WriteLine("odbc: {0} users", odbc.ExecuteScalar("SELECT Count(*) FROM [Database Users]"))
        End If

        ' CWebMail sends through the SMTP server that App.config names (its mailSettings).
        If args.Contains("mail") Then
            Dim mail As New CWebMail("manager@example.org", "staff@example.org", "Example", "Sent by the DataTools example.", Nothing)
            mail.Send()
            Console.WriteLine("mail: sent")
        End If
    End Sub

    Private Function Arg(ByVal args() As String, ByVal prefix As String) As String
        Return args.Where(Function(a) a.StartsWith(prefix)).Select(Function(a) a.Substring(prefix.Length)).FirstOrDefault()
    End Function

End Module
