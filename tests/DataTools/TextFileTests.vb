Imports fenvibex.DataTools

Public Class TextFileTests

    <Fact>
    Public Sub DelimitedTextBecomesRowsWithTrimmedFieldsAndNullBlanks()
        ' Fields split on comma and rows on pipe; spaces around a field are trimmed, an empty
        ' field becomes DBNull, and the one-field last row has DBNull in the columns it lacks.
        Dim f As CDelimitedFile = CDelimitedFile.FromString("people.csv", "Smith, Ann ,55|Jones,,7|Lee", ",", "|")
        Dim t As DataTable = f.CopyTable()
        Assert.Equal(3, t.Rows.Count)
        Assert.Equal(3, t.Columns.Count)
        Assert.Equal("Ann", t.Rows(0)("Column2"))
        Assert.True(IsDBNull(t.Rows(1)("Column2")))
        Assert.True(IsDBNull(t.Rows(2)("Column3")))
        ' Empty input gives Nothing rather than a file object.
        Assert.Null(CDelimitedFile.FromString("empty.csv", ""))
    End Sub

    <Fact>
    Public Sub FixedWidthTextIsCutAtTheColumnWidths()
        Using s As New MemoryStream(Text.Encoding.ASCII.GetBytes("AB  12345" & vbNewLine & "CDEF6789"))
            ' Widths 4 and 5 cut the first line into a padded first field and the five digits; the
            ' second line is one character short and still yields its first four.
            Dim f As CFixedWidthFile = CFixedWidthFile.FromStream("fixed.txt", s, New Integer() {4, 5})
            Dim t As DataTable = f.CopyTable()
            Assert.Equal(2, t.Rows.Count)
            Assert.Equal("AB", CStr(t.Rows(0)(0)).Trim())
            Assert.Equal("12345", CStr(t.Rows(0)(1)).Trim())
            Assert.Equal("CDEF", CStr(t.Rows(1)(0)).Trim())
        End Using
    End Sub

End Class
