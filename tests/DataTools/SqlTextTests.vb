Imports fenvibex.DataTools

' The SQL text helpers every table class builds its statements with.
Public Class SqlTextTests

    <Fact>
    Public Sub BuildSqlJoinsConditionsGroupHavingAndOrder()
        Dim q As New CBuildSQL()
        q.SQL = "SELECT ContactID, Count(*) FROM People"
        q.AddItem("Active = -1")
        ' An empty condition is skipped, so the WHERE below holds two terms, not an empty third.
        q.AddItem("")
        q.AddItem("CountyID = 3")
        q.GroupBy = "ContactID"
        q.AddHaving("Count(*) > 1")
        q.Order = "ContactID"
        ' Each condition is wrapped, the set is joined with AND and wrapped again; HAVING gets the
        ' same two levels for its one item, and the clauses follow in WHERE, GROUP BY, HAVING,
        ' ORDER BY order.
        Assert.Equal("SELECT ContactID, Count(*) FROM People WHERE ((Active = -1) AND (CountyID = 3)) GROUP BY ContactID HAVING ((Count(*) > 1)) ORDER BY ContactID", q.SQL)

        Dim copy As CBuildSQL = q.Clone()
        ' Clear drops the WHERE and HAVING conditions but keeps GroupBy and Order, while the clone
        ' taken before it keeps its own conditions.
        q.Clear()
        Assert.Equal("SELECT ContactID, Count(*) FROM People GROUP BY ContactID ORDER BY ContactID", q.SQL)
        Assert.Contains("WHERE ((Active = -1) AND (CountyID = 3))", copy.SQL)
    End Sub

    <Fact>
    Public Sub QuoteDoublesApostrophesAndQuotesNothingAsEmpty()
        Assert.Equal("'O''Brien'", CDataClientBase.Quote("O'Brien"))
        ' Nothing is quoted as an empty SQL string, not as NULL.
        Assert.Equal("''", CDataClientBase.Quote(Nothing))
    End Sub

    <Fact>
    Public Sub SqlServerAndOdbcClientsWriteDatesAndNullChecksInTheirDialect()
        Dim d As New DateTime(2024, 3, 5, 14, 7, 0)
        For Each client As CDataClientBase In New CDataClientBase() {New CDataClient("127.0.0.1", "GARVADOR", "sa", "sa", Nothing), New CODBCDataClient("GARVADOR", "sa", "sa")}
            Assert.Equal("'2024-03-05T14:07:00'", client.FormatDate(d))
            ' With True, the date is kept and the time is set to midnight.
            Assert.Equal("'2024-03-05T00:00:00'", client.FormatDate(d, True))
            Assert.Equal("IsNull(LastName, '')", client.IsNullCheck("LastName", "''"))
        Next
    End Sub

End Class
