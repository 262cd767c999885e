Imports fenvibex.DataTools

' The lock file beside an Access database, as the Manager's View Connections and Receive Data
' screens read it.
Public Class AccessLockFileTests

    <Fact>
    Public Sub ConnectedUsersKeepEveryCharacterOfTheirNames()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Try
            ' A 64-byte entry holds the machine name at offset 0 and the user name at offset 32,
            ' with the rest zero; names ending in a digit show that the last character survives.
            Dim entry(63) As Byte
            Text.Encoding.ASCII.GetBytes("OFFICE-PC2").CopyTo(entry, 0)
            Text.Encoding.ASCII.GetBytes("Admin2").CopyTo(entry, 32)
            File.WriteAllBytes(Path.Combine(dir, "GARVADOR.ldb"), entry)
            ' An empty .mdb sits beside the lock file, because GetConnectedUsers is given the
            ' database path and the lock file shares its base name.
            File.WriteAllText(Path.Combine(dir, "GARVADOR.mdb"), "")
            Dim user As CAccessDataClient.ConnectedUser = CAccessDataClient.GetConnectedUsers(Path.Combine(dir, "GARVADOR.mdb"), True).Single()
            Assert.Equal("OFFICE-PC2", user.Machine)
            Assert.Equal("Admin2", user.User)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
