Imports System.Text.RegularExpressions
Imports fenvibex.DataTools

Public Class DelimitedFileTests

    <Fact>
    Public Sub WindowsLinesStayMatchedToRowsAndAColumnSubsetIsWrittenWithoutATrailingDelimiter()
        Dim f As CDelimitedFile = CDelimitedFile.FromString("people.csv", "Ann,Smith,55" & vbCrLf & "Bob,Jones,7" & vbCrLf)
        ' Two CRLF-ended lines give two rows, and Line(1) comes back without a trailing CR.
        Assert.Equal(2, f.CopyTable().Rows.Count)
        Assert.Equal("Bob,Jones,7", f.Line(1))
        ' InsertRow at 0 shifts the rest down, giving the order the written output expects.
        Assert.True(f.InsertRow(0, "Cy,Lee,9"))
        Assert.Equal("Cy,Lee,9", f.Line(0))
        Using ms As New MemoryStream(), sw As New StreamWriter(ms)
            ' The pattern keeps Column1 and Column2; each line ends after the last kept field with
            ' no delimiter, and 3 rows are reported.
            Assert.Equal(3, f.WriteFile(sw, New Regex("^Column[12]$"), False))
            sw.Flush()
            Assert.Equal("Cy,Lee" & sw.NewLine & "Ann,Smith" & sw.NewLine & "Bob,Jones" & sw.NewLine, Text.Encoding.UTF8.GetString(ms.ToArray()))
        End Using
    End Sub

End Class
