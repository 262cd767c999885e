Imports fenvibex.DataTools

' The SQL Server data client, as cApp makes it, against the SQL Server stand-in.
Public Class DataClientTests

    <SqlFact>
    Public Sub ReadsWritesAndRollsBackATransaction()
        Dim dc As CDataClient = StandIn.NewClient()
        ' The name is T plus eight hex digits of a new GUID, so runs don't collide; the DROP at
        ' the end runs only if every assert before it passes.
        Dim table As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        dc.ExecuteNonQuery("CREATE TABLE " & table & " (ID int, Name nvarchar(50))")
        ' Quote doubles the apostrophe, so the name reads back exactly as written.
        Assert.Equal(1, dc.ExecuteNonQuery("INSERT INTO " & table & " (ID, Name) VALUES (1, " & CDataClientBase.Quote("O'Hara") & ")"))
        Assert.Equal("O'Hara", dc.ExecuteScalar("SELECT Name FROM " & table & " WHERE ID = 1"))

        dc.BeginTransaction()
        dc.ExecuteNonQuery("INSERT INTO " & table & " (ID, Name) VALUES (2, 'Second')")
        Assert.Equal(2, CInt(dc.ExecuteScalar("SELECT Count(*) FROM " & table)))
        ' The second insert was counted inside the transaction; after the rollback only row 1 may
        ' remain, as the reader checks.
        dc.RollBackTransaction()
        Assert.False(dc.TransactionIsOpen)

        Using r As IDataReader = dc.ExecuteReader("SELECT ID, Name FROM " & table & " ORDER BY ID")
            Assert.True(r.Read())
            Assert.Equal(1, r.GetInt32(0))
            Assert.False(r.Read())
        End Using
        Assert.Contains(table, dc.GetSchema().Rows.Cast(Of DataRow)().Select(Function(row) CStr(row("TABLE_NAME"))))
        dc.ExecuteNonQuery("DROP TABLE " & table)
    End Sub

End Class
