Imports fenvibex.DataTools

Public Class SecurityTests

    <Fact>
    Public Sub TextRoundTripsThroughEachProviderAndNeedsTheKey()
        ' Every member of SymmectricProviders is run, and each Decrypt uses a new CSecurity, so no
        ' state carries over from Encrypt.
        For Each p As CSecurity.SymmectricProviders In [Enum].GetValues(GetType(CSecurity.SymmectricProviders))
            Dim sec As New CSecurity(p)
            Dim secret As String = sec.Encrypt("Password1 é", "the key")
            Assert.NotEqual("Password1 é", secret)
            Assert.Equal("Password1 é", New CSecurity(p).Decrypt(secret, "the key"))
            ' A wrong key may throw or return other text; if it throws, wrong stays Nothing, which
            ' also differs from the original.
            Dim wrong As String = Nothing
            Try
                wrong = New CSecurity(p).Decrypt(secret, "another key")
            Catch ex As System.Security.Cryptography.CryptographicException
            End Try
            Assert.NotEqual("Password1 é", wrong)
        Next
        ' An empty key must throw CryptographicException with the default provider.
        Assert.Throws(Of System.Security.Cryptography.CryptographicException)(Function() New CSecurity().Encrypt("x", ""))
    End Sub

    <Fact>
    Public Sub FileRoundTripsAndItsHashIsLowerHexWithDashes()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Try
            Dim plain As String = Path.Combine(dir, "data.mdb")
            ' The file is 20000 bytes with values 0 to 250 repeating, so any shifted or lost byte
            ' changes the content.
            File.WriteAllBytes(plain, Enumerable.Range(0, 20000).Select(Function(i) CByte(i Mod 251)).ToArray())
            Dim sec As New CSecurity()
            Assert.True(sec.EncryptFile(plain, plain & ".enc", "backup key"))
            Assert.NotEqual(File.ReadAllBytes(plain), File.ReadAllBytes(plain & ".enc"))
            Assert.True(New CSecurity().DecryptFile(plain & ".enc", plain & ".out", "backup key"))
            Assert.Equal(File.ReadAllBytes(plain), File.ReadAllBytes(plain & ".out"))
            Dim inMemory As MemoryStream = Nothing
            Assert.True(New CSecurity().DecryptFileToMemory(plain & ".enc", inMemory, "backup key"))
            ' DecryptFileToMemory hands back a stream through its ByRef argument; rewinding to 0
            ' lets the whole decrypted content be read from the start.
            inMemory.Position = 0
            Assert.Equal(File.ReadAllBytes(plain), New BinaryReader(inMemory).ReadBytes(CInt(inMemory.Length)))

            Dim hash As String = CSecurity.FileHashSHA512(plain)
            ' SHA-512 gives 64 bytes: 63 lower-case hex pairs each followed by a dash, then a last
            ' pair, 191 characters in all.
            Assert.Matches("^([0-9a-f]{2}-){63}[0-9a-f]{2}$", hash)
            Assert.Equal(hash, CSecurity.FileHashSHA512(plain & ".out"))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub HashesCompareEqualOnlyForTheSameText()
        Assert.True(CSecurity.SHA1Compare("secret", CSecurity.SHA1ComputeHash("secret")))
        ' SHA1Compare takes the plain text and a stored hash; a change of case alone must fail.
        Assert.False(CSecurity.SHA1Compare("Secret", CSecurity.SHA1ComputeHash("secret")))
        Assert.Equal(CSecurity.SHA512Hash("abc"), CSecurity.SHA512Hash("abc"))
        Assert.NotEqual(CSecurity.SHA256ComputeHash("abc"), CSecurity.SHA256ComputeHash("abd"))
    End Sub

End Class
