Imports System.Text
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Wraps symmetric encryption of strings and files, hashing helpers and a password generator. Every
''' instance method uses one SymmetricAlgorithm that is created lazily and then reused. Calls on one
''' object therefore share its Key and IV settings and must not overlap. The string methods derive
''' both key and IV from the key text, while the file methods store a fresh IV in their output.
''' </summary>
Public Class CSecurity
    Public Enum SymmectricProviders
        DES
        RC2
        Rijndael
        TripleDES
    End Enum
    ''' <summary>
    ''' Rijndael is the default; the Provider constructor changes it only for DES, RC2 and
    ''' TripleDES.
    ''' </summary>
    Private m_Provider As SymmectricProviders = SymmectricProviders.Rijndael
    ''' <summary>
    ''' Cached algorithm built by getProvider; when it is set through the constructor it takes over
    ''' entirely and m_Provider is never consulted.
    ''' </summary>
    Private m_Algorithm As SymmetricAlgorithm = Nothing
    ''' <summary>
    ''' Chunk size read from the input on each pass of the file encryption loops.
    ''' </summary>
    Private Const BUFFSZ As Integer = 4096

    ''' <summary>
    ''' Raised by Crypt when the SHA-512 stored in an encrypted file differs from that of the
    ''' decrypted output. Crypt's own catch stores it and rethrows it unchanged, and CryptFiles does
    ''' the same, so callers of DecryptFile can catch this type.
    ''' </summary>
    Public Class HashInvalidException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Sub New()

    End Sub
    ''' <summary>
    ''' Uses the given algorithm as is, with its own key size, block size and padding; getProvider
    ''' then never builds one.
    ''' </summary>
    Sub New(ByVal Algorithm As SymmetricAlgorithm)
        m_Algorithm = Algorithm
    End Sub
    ''' <summary>
    ''' Rijndael needs no case because m_Provider already defaults to it; any other value also
    ''' leaves Rijndael.
    ''' </summary>
    Sub New(ByVal Provider As SymmectricProviders)
        Select Case Provider
            Case SymmectricProviders.DES
                m_Provider = SymmectricProviders.DES

            Case SymmectricProviders.RC2
                m_Provider = SymmectricProviders.RC2

            Case SymmectricProviders.TripleDES
                m_Provider = SymmectricProviders.TripleDES

        End Select
    End Sub

    ''' <summary>
    ''' Builds the algorithm on first use and keeps it in m_Algorithm, so later calls reuse the same
    ''' object and only reset its Key and IV. Only the Rijndael branch sets padding explicitly; the
    ''' other providers keep their default.
    ''' </summary>
    Private Function getProvider() As SymmetricAlgorithm
        If m_Algorithm Is Nothing Then
            Select Case m_Provider
                Case SymmectricProviders.DES
                    m_Algorithm = New DESCryptoServiceProvider

                Case SymmectricProviders.RC2
                    m_Algorithm = New RC2CryptoServiceProvider

                Case SymmectricProviders.TripleDES
                    m_Algorithm = New TripleDESCryptoServiceProvider

                Case Else
                    m_Algorithm = New RijndaelManaged
                    m_Algorithm.Padding = PaddingMode.PKCS7
            End Select
        End If
        Return m_Algorithm
    End Function

    Public Function Encrypt(ByVal text As String, ByVal key As String) As String
        ' In VB a string compares equal to Nothing when it is empty as well, so both Nothing and
        ' "" return Nothing without encrypting.
        If text = Nothing Then Return Nothing
        Dim Algorithm As SymmetricAlgorithm = getProvider()

        ' Key and IV both come from the key text alone, so the same text and key always give the
        ' same Base64 output, and Decrypt needs only the key to rebuild them.
        setupSymmAlg(Algorithm, key)
        ' ISO-8859-1 maps each character to one byte; characters outside that set do not come back
        ' unchanged from Decrypt.
        Dim input As Byte() = Encoding.GetEncoding("ISO-8859-1").GetBytes(text)
        Return Convert.ToBase64String(Transform(input, Algorithm.CreateEncryptor()))
    End Function
    Public Function Decrypt(ByVal text As String, ByVal key As String) As String
        ' Same Nothing/empty rule as Encrypt. Input must be Base64 produced by Encrypt with the
        ' same key and provider, otherwise FromBase64String or the final block can throw.
        If text = Nothing Then Return Nothing
        Dim Algorithm As SymmetricAlgorithm = getProvider()

        setupSymmAlg(Algorithm, key)
        Dim input As Byte() = Convert.FromBase64String(text)
        Dim buff() As Byte = Transform(input, Algorithm.CreateDecryptor())
        Return Encoding.GetEncoding("ISO-8859-1").GetString(buff)
    End Function

    Private Sub setupSymmAlg(ByRef Algorithm As SymmetricAlgorithm, ByVal key As String)
        ' KeySize and BlockSize are in bits; for Rijndael with its default 256-bit key and 128-bit
        ' block this asks getKey for 32 key bytes and 16 IV bytes from the same text.
        Algorithm.Key = getKey(key, Algorithm.KeySize)
        Algorithm.IV = getKey(key, Algorithm.BlockSize)
    End Sub
    ''' <summary>
    ''' Runs the whole input through the transform in memory and returns every output byte.
    ''' FlushFinalBlock adds padding when encrypting and strips it when decrypting, where a wrong
    ''' key usually surfaces as a CryptographicException.
    ''' </summary>
    Private Function Transform(ByVal input() As Byte, ByVal CryptoTransform As ICryptoTransform) As Byte()
        ' create the necessary streams
        Dim memStream As MemoryStream = New MemoryStream
        Dim cryptStream As CryptoStream = New CryptoStream(memStream, CryptoTransform, CryptoStreamMode.Write)
        ' transform the bytes as requested
        cryptStream.Write(input, 0, input.Length)
        cryptStream.FlushFinalBlock()
        ' Read the memory stream and convert it back into byte array
        memStream.Position = 0
        Dim result As Byte() = memStream.ToArray()
        ' close and release the streams
        memStream.Close()
        cryptStream.Close()
        ' hand back the encrypted buffer
        Return result
    End Function
    ''' <summary>
    ''' Derives bytes with Rfc2898DeriveBytes (PBKDF2), salted with the 16-byte MD5 of the key
    ''' text's ASCII bytes, so the result depends only on the text. A new deriver is made on each
    ''' call, so asking for 16 bytes returns the first 16 of what asking for 32 would return.
    ''' </summary>
    Private Function getKey(ByVal KeyText As String, ByVal MaxKeyLength As Integer) As Byte()
        ' return a key of the specified length, based on the keytext parameter
        If KeyText.Length = 0 Then Throw New CryptographicException("CSecurity: The specified key was empty.")
        If MaxKeyLength = 0 Then Throw New CryptographicException("CSecurity: The specified maximum key length was zero.")

        Dim PDB As Rfc2898DeriveBytes
        Dim MD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        ' Hash the key
        PDB = New Rfc2898DeriveBytes(KeyText, MD5.ComputeHash(Encoding.ASCII.GetBytes(KeyText)))
        ' MaxKeyLength is in bits; the division gives a Double that converts implicitly to the
        ' byte count, e.g. 192 gives 24 for TripleDES.
        Return PDB.GetBytes(MaxKeyLength / 8)
    End Function

    ''' <summary>
    ''' Builds a password of PwdLength lowercase letters and digits with at least one digit whenever
    ''' PwdLength is 1 or more; a length of zero or less returns "".
    ''' </summary>
    Public Shared Function RandomPasswd(ByVal PwdLength As Integer, Optional ByVal FirstCharCanBeNumeric As Boolean = False) As String
        Dim rng As RandomNumberGenerator = New RNGCryptoServiceProvider()
        Dim s As String = ""
        Dim NumFound As Boolean = False

        For i As Integer = 1 To PwdLength
            ' Each position draws from 1 to PwdLength and becomes a digit when the draw equals
            ' PwdLength, about a 1-in-PwdLength chance. And evaluates both sides, so the draw
            ' always happens. The first position can be a digit through this branch only when
            ' FirstCharCanBeNumeric is True.
            If SecureNext(rng, 1, PwdLength + 1) = PwdLength And (FirstCharCanBeNumeric Or i > 1) Then
                NumFound = True
                ' Character codes 48 to 57 are the ASCII digits 0-9.
                s = s & Chr(SecureNext(rng, 48, 58))
            Else
                ' Forces a digit into the last position if none appeared before; with PwdLength 1
                ' the only character is therefore a digit even when FirstCharCanBeNumeric is
                ' False.
                If NumFound = False And i = PwdLength Then
                    s = s & Chr(SecureNext(rng, 48, 58))
                Else
                    ' Codes 97 to 122, the lowercase letters a-z.
                    s = s & Chr(SecureNext(rng, 97, 123))
                End If
            End If
        Next

        Return s
    End Function

    ''' <summary>
    ''' Returns a uniform integer from minValue to maxValue - 1 built from 32-bit random values,
    ''' rejecting draws that would bias the remainder; when maxValue is not above minValue it
    ''' returns minValue.
    ''' </summary>
    Private Shared Function SecureNext(ByVal rng As RandomNumberGenerator, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        Dim range As Long = CLng(maxValue) - minValue
        If range <= 0 Then Return minValue
        ' Largest multiple of range not above 2^32. For range 10, 2^32 mod 10 is 6, so limit is
        ' 4294967290 and the top six values are redrawn, leaving each remainder 0-9 equally
        ' likely.
        Dim limit As Long = 4294967296L - (4294967296L Mod range)
        Dim buff(3) As Byte
        Dim value As Long
        Do
            rng.GetBytes(buff)
            value = BitConverter.ToUInt32(buff, 0)
        Loop While value >= limit
        Return CInt(minValue + value Mod range)
    End Function

    ''' <summary>
    ''' Hashes the UTF-16 little-endian bytes of Text, not UTF-8, and returns Base64; the caller
    ''' supplies and owns the algorithm.
    ''' </summary>
    Public Shared Function ComputeHash(ByVal Algorithm As HashAlgorithm, ByVal Text As String) As String
        Dim HashByte() As Byte
        Dim Hash As String
        ' memorizza la stringa da crittografare in un array di Byte
        Dim textConverter As New UnicodeEncoding()
        ' Hash the byte buffer
        HashByte = Algorithm.ComputeHash(textConverter.GetBytes(Text))
        textConverter = Nothing
        Hash = Convert.ToBase64String(HashByte)
        Return Hash
    End Function
    ''' <summary>
    ''' Same encoding and output as ComputeHash with SHA-1: 20 hash bytes give a 28-character Base64
    ''' string.
    ''' </summary>
    Public Shared Function SHA1ComputeHash(ByVal _Text As String) As String
        Dim HashByte() As Byte
        Dim Hash As String
        ' memorizza la stringa da crittografare in un array di Byte
        Dim textConverter As New UnicodeEncoding()
        Dim SHA1Algorithm As New SHA1CryptoServiceProvider
        ' Hash the byte buffer
        HashByte = SHA1Algorithm.ComputeHash(textConverter.GetBytes(_Text))
        textConverter = Nothing
        Hash = Convert.ToBase64String(HashByte)
        Return Hash
    End Function
    ''' <summary>
    ''' SHA-256 form of the same scheme: 32 hash bytes give 44 Base64 characters.
    ''' </summary>
    Public Shared Function SHA256ComputeHash(ByVal _Text As String) As String
        Dim HashByte() As Byte
        Dim Hash As String
        ' memorizza la stringa da crittografare in un array di Byte
        Dim textConverter As New UnicodeEncoding()
        Dim sha256Algorithm As New SHA256Managed
        ' Hash the byte buffer
        HashByte = sha256Algorithm.ComputeHash(textConverter.GetBytes(_Text))
        textConverter = Nothing
        Hash = Convert.ToBase64String(HashByte)
        Return Hash
    End Function
    ''' <summary>
    ''' Recomputes the SHA1ComputeHash form of _Text and compares it ordinally and case-sensitively
    ''' with _Hash. _Hash must not be Nothing, since Equals is called on it.
    ''' </summary>
    Public Shared Function SHA1Compare(ByVal _Text As String, ByVal _Hash As String) As Boolean
        Dim HashByte() As Byte
        Dim Hash As String
        ' memorizza la stringa da crittografare in un array di Byte
        Dim textConverter As New UnicodeEncoding()
        Dim SHA1Algorithm As New SHA1CryptoServiceProvider
        ' Hash the byte buffer
        HashByte = SHA1Algorithm.ComputeHash(textConverter.GetBytes(_Text))
        textConverter = Nothing
        Hash = Convert.ToBase64String(HashByte)
        Return _Hash.Equals(Hash)
    End Function

    ''' <summary>
    ''' Sets _HashField to the SHA1ComputeHash of _OldField in every row of _DBTable and returns the
    ''' total rows updated. Table and column names go into the SQL text as given, so they must be
    ''' valid identifiers; the values themselves travel as parameters.
    ''' </summary>
    Public Shared Function SHA1CopyDBField(ByVal _ConnStr As String, _
                                          ByVal _OldField As String, _
                                          ByVal _HashField As String, _
                                          ByVal _DBTable As String) As Integer

        Dim _values As New List(Of String)
        Dim _reader As SqlDataReader
        Dim _SQLConn As New SqlConnection(_ConnStr)
        _SQLConn.Open()
        Dim _SQLCmd As New SqlCommand("select distinct " & _OldField & " from " & _DBTable & " where " & _OldField & " is not null", _SQLConn)
        _reader = _SQLCmd.ExecuteReader()
        While _reader.Read()
            If Not IsDBNull(_reader(_OldField)) Then
                _values.Add(CStr(_reader(_OldField)))
            End If
        End While
        ' The reader is closed before any update because the connection cannot run a second
        ' command while it is open, unless the connection string enables multiple active result
        ' sets; that is why values are buffered in _values first.
        _reader.Close()
        Dim _res As Integer = 0
        ' One update per distinct value covers every row holding it, so the result counts rows,
        ' not values: 3 rows of "a" and 1 of "b" run 2 updates and return 4.
        For Each _value As String In _values
            Dim _updCmd As New SqlCommand("update " & _DBTable & " " &
                                          "set " & _HashField & " = @hash " &
                                          "where " & _OldField & " = @old", _SQLConn)
            _updCmd.Parameters.AddWithValue("@hash", SHA1ComputeHash(_value))
            _updCmd.Parameters.AddWithValue("@old", _value)
            _res += _updCmd.ExecuteNonQuery()
        Next
        _SQLConn.Close()
        _SQLConn = Nothing
        _reader = Nothing
        Return _res
    End Function

    ''' <summary>
    ''' Returns lowercase hex pairs joined by dashes, a different format from the Base64 of
    ''' SHA512Hash; 64 hash bytes give 191 characters.
    ''' </summary>
    Public Shared Function FileHashSHA512(ByVal FileName As String) As String
        Dim sha As SHA512Managed = New SHA512Managed()
        Dim fs As FileStream = File.OpenRead(FileName)
        Dim hash() As Byte = sha.ComputeHash(fs)
        fs.Close()
        Return BitConverter.ToString(hash).ToLower
    End Function
    Public Shared Function SHA512Hash(ByRef ms As MemoryStream) As String
        ' ToArray copies the whole stream whatever its Position.
        Return SHA512Hash(ms.ToArray)
    End Function
    ' Byte version of SHA512 hash
    Public Shared Function SHA512Hash(ByVal bytes As Byte()) As String
        ' A Nothing array gives an empty string instead of throwing.
        If bytes Is Nothing Then Return String.Empty
        Dim sha As SHA512Managed = New SHA512Managed()
        Dim hash As String = Convert.ToBase64String(sha.ComputeHash(bytes))
        Return hash
    End Function
    ' String version of SHA512 hash
    Public Shared Function SHA512Hash(ByVal data As String) As String
        ' Hashes UTF-16 little-endian bytes, so the result differs from a hash of the same text's
        ' UTF-8 bytes.
        Return SHA512Hash((New UnicodeEncoding()).GetBytes(data))
    End Function

    ''' <summary>
    ''' Raised by the file loops with the bytes read so far and the input's total length.
    ''' </summary>
    Public Event CryptFileProgress(ByVal SoFar As Long, ByVal Total As Long)

    'We'll use a common function to encrypt and decrypt
    Protected Enum CryptDirection
        DECRYPT
        ENCRYPT
    End Enum
    ''' <summary>
    ''' Streams _inStream through the algorithm into _outStream. Encrypting writes a 64-byte SHA-512
    ''' of the plaintext, the ASCII marker "D-ENCRYPT", the IV and then the ciphertext. Decrypting
    ''' reads that header back and checks the hash against the output after the last block. Input
    ''' must be seekable and start at position 0, and output must be readable and seekable for the
    ''' check. Errors are held until cleanup and then rethrown.
    ''' </summary>
    Protected Function Crypt(ByVal _CryptDir As CryptDirection, _
                                ByVal _inStream As Stream, _
                                ByVal _outStream As Stream, _
                                ByVal _Key As String) As Boolean
        Dim CryptStream As CryptoStream = Nothing
        Dim Cryptor As ICryptoTransform = Nothing
        Dim buffer(BUFFSZ) As Byte
        Dim Success As Boolean = False
        Dim Alg As SymmetricAlgorithm = getProvider()
        Dim exFound As Exception = Nothing
        Dim HASH As SHA512Managed = CType(SHA512.Create(), SHA512Managed)
        ' SHA-512 has 512 bits, so HASH_BYTES is 64.
        Dim HASH_BYTES As Integer = HASH.HashSize / 8
        Dim hashComputed() As Byte = Nothing
        hashComputed = New Byte(HASH_BYTES) {}
        Try
            Alg.Key = getKey(_Key, Alg.KeySize)
            If _CryptDir = CryptDirection.DECRYPT Then
                ' Read first x amount of bytes to get the hash from instream
                If _inStream.Length > HASH_BYTES Then
                    _inStream.Read(hashComputed, 0, HASH_BYTES)
                    Dim ident("D-ENCRYPT".Length) As Byte
                    _inStream.Read(ident, 0, "D-ENCRYPT".Length)
                    ' we will not do any verification on the hash if the magic words are not found
                    If Encoding.ASCII.GetString(ident, 0, "D-ENCRYPT".Length) <> "D-ENCRYPT" Then
                        _inStream.Seek(0&, SeekOrigin.Begin)
                        hashComputed = Nothing
                    End If
                End If
                ' One block of IV: 16 bytes for Rijndael's 128-bit block, 8 for DES, RC2 and
                ' TripleDES.
                Dim IV(CInt((Alg.BlockSize / 8) - 1)) As Byte
                _inStream.Read(IV, 0, IV.Length)
                Alg.IV = IV
                Cryptor = Alg.CreateDecryptor()
            Else
                ' Generate a new IV each encryption
                Alg.GenerateIV()
                ' Get the HASH of the in stream.
                hashComputed = HASH.ComputeHash(_inStream)
                ' Write the hash to the out stream.
                _outStream.Write(hashComputed, 0, HASH_BYTES)
                ' Write magic words to identify decrypted correctly.
                _outStream.Write(ASCIIEncoding.ASCII.GetBytes("D-ENCRYPT"), 0, "D-ENCRYPT".Length)
                ' Reset stream position
                _inStream.Seek(0, SeekOrigin.Begin)
                ' Hashing read the input to its end and the seek above rewinds it for encryption.
                ' The IV is written after hash and marker, matching the read order of the decrypt
                ' branch.
                _outStream.Write(Alg.IV, 0, Alg.IV.Length)
                Cryptor = Alg.CreateEncryptor()
            End If
            ' leaveOpen True keeps _outStream open when CryptStream is closed, so the hash check
            ' can still read it and CryptFileToMemory can hand back its MemoryStream.
            CryptStream = New CryptoStream(_outStream, Cryptor, CryptoStreamMode.Write, True)

            Dim nextNotify As Long = 0
            Dim notifyTick As Long = 300
            Dim TotalRead As Long = 0
            Dim BytesRead As Integer = 0

            BytesRead = _inStream.Read(buffer, 0, BUFFSZ)
            Do While BytesRead > 0
                TotalRead += BytesRead
                CryptStream.Write(buffer, 0, BytesRead)
                'Reduce the number of times we raise the event
                'Ticks - milliseconds - 10000 ticks per millisecond
                If nextNotify = 0 OrElse _
                    (((Date.Now.Ticks - nextNotify) / 10000) >= notifyTick) OrElse _
                    TotalRead = _inStream.Length Then
                    ' Fires on the first chunk, then at most every 300 ms, and always when the
                    ' last input byte has been read.
                    RaiseEvent CryptFileProgress(TotalRead, _inStream.Length)
                    nextNotify = Date.Now.Ticks
                End If

                BytesRead = _inStream.Read(buffer, 0, BUFFSZ)
            Loop

            ' Writes the final padded block; when decrypting, a wrong key usually fails here with
            ' a CryptographicException.
            CryptStream.FlushFinalBlock()
            ' Check hash; if it matches, we're all set.  Otherwise throw an error
            If _CryptDir = CryptDirection.DECRYPT AndAlso hashComputed IsNot Nothing Then
                ' Reset stream position
                _outStream.Seek(0, SeekOrigin.Begin)
                ' The whole output from position 0 is hashed, so the check covers only the
                ' decrypted bytes when _outStream started empty. The decrypted bytes remain in the
                ' output even when the check fails.
                Dim decryptedHash() As Byte = HASH.ComputeHash(_outStream)
                Dim HashValid As Boolean = True
                For i As Integer = 0 To HASH_BYTES - 1
                    ' Any differing byte among the 64 marks the data invalid.
                    If decryptedHash.Length <= i OrElse hashComputed.Length <= i OrElse decryptedHash(i) <> hashComputed(i) Then
                        HashValid = False
                        Exit For
                    End If
                Next
                If Not HashValid Then
                    Throw New HashInvalidException("The decrypted stream's hash does not match the original; do not trust the decrypted data.")
                End If
            End If
            Success = True
        Catch ex As Exception
            ' The error is kept rather than thrown so that Finally's cleanup runs first and this
            ' first error takes precedence over any raised while closing.
            exFound = ex
        Finally
            Try
                If Not CryptStream Is Nothing Then
                    CryptStream.Close()
                    CryptStream.Dispose()
                    CryptStream = Nothing
                End If
            Catch ex As CryptographicException
                ' Closing can throw on bad final padding, the usual sign of a wrong key; this is
                ' reported only if nothing failed earlier.
                If exFound Is Nothing Then
                    exFound = New Exception("Error closing cryptographic stream.  This is most likely due to an incorrect password/key.", ex)
                End If
            Catch ex As Exception
                If exFound Is Nothing Then
                    exFound = New Exception("Error closing cryptographic stream.  This may be due to an incorrect password/key." & Environment.NewLine & "Exception message: " & ex.Message, ex)
                End If
            End Try
            If Cryptor IsNot Nothing Then
                Cryptor.Dispose()
                Cryptor = Nothing
            End If
        End Try
        If Not exFound Is Nothing Then
            Throw exFound
        End If
        Return Success
    End Function
    ''' <summary>
    ''' Opens both files and passes them to Crypt. The output is opened ReadWrite because the
    ''' decrypt hash check reads it back, and with _Overwrite False, CreateNew throws if the file
    ''' exists. Both files are closed before any error is rethrown.
    ''' </summary>
    Protected Function CryptFiles(ByVal _CryptDir As CryptDirection, _
                                ByVal _inFile As String, _
                                ByVal _outFile As String, _
                                ByVal _Key As String, Optional ByVal _Overwrite As Boolean = True) As Boolean
        Dim inStream As FileStream = Nothing
        Dim outStream As FileStream = Nothing
        Dim Success As Boolean = False
        Dim exFound As Exception = Nothing
        Try
            Try
                If _Overwrite Then
                    outStream = New FileStream(_outFile, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                Else
                    outStream = New FileStream(_outFile, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None)
                End If
                ' The output is opened first, so it has already been created or truncated when
                ' opening the input fails.
                inStream = New FileStream(_inFile, FileMode.Open, FileAccess.Read)
            Catch ex As IOException
                ' A non-Nothing outStream means the failure came from opening the input.
                If Not outStream Is Nothing Then
                    Throw New Exception("Error opening input file for " & IIf(_CryptDir = CryptDirection.DECRYPT, "decryption", "encryption") & "." & Environment.NewLine & Environment.NewLine & ex.Message, ex)
                End If
                Throw New Exception("Error creating and opening output file for " & IIf(_CryptDir = CryptDirection.DECRYPT, "decryption", "encryption") & "." & Environment.NewLine & Environment.NewLine & ex.Message, ex)
            End Try
            Success = Crypt(_CryptDir, inStream, outStream, _Key)
        Catch ex As Exception
            exFound = ex
        Finally
            If Not IsNothing(outStream) Then
                outStream.Close()
                outStream.Dispose()
                outStream = Nothing
            End If
            If Not IsNothing(inStream) Then
                inStream.Close()
                inStream.Dispose()
                inStream = Nothing
            End If
        End Try
        If Not exFound Is Nothing Then
            Throw exFound
        End If
        Return Success
    End Function
    ''' <summary>
    ''' Runs a file through Crypt into a MemoryStream; a Nothing argument is replaced by a new
    ''' stream that the caller receives through ByRef. The stream stays open and is left at its end,
    ''' so callers reset Position before reading.
    ''' </summary>
    Protected Function CryptFileToMemory(ByVal _CryptDir As CryptDirection, _
                                ByVal _inFile As String, _
                                ByRef _outStream As MemoryStream, _
                                ByVal _Key As String) As Boolean
        Dim inStream As FileStream = Nothing
        Dim Success As Boolean = False
        Dim exFound As Exception = Nothing
        Try
            If _outStream Is Nothing Then
                _outStream = New MemoryStream()
            End If

            inStream = New FileStream(_inFile, FileMode.Open, FileAccess.Read)
            Success = Crypt(_CryptDir, inStream, _outStream, _Key)
        Catch ex As Exception
            exFound = ex
        Finally
            If Not IsNothing(inStream) Then
                inStream.Close()
                inStream.Dispose()
                inStream = Nothing
            End If
        End Try
        If Not exFound Is Nothing Then
            Throw exFound
        End If
        Return Success
    End Function

    ''' <summary>
    ''' Writes and reads a simpler layout: the IV followed by ciphertext, with no hash or marker.
    ''' Any exception inside the Try only yields False, while key problems before it are thrown.
    ''' </summary>
    Protected Function CryptFilesOLD(ByVal _CryptDir As CryptDirection, _
                                ByVal _inFile As String, _
                                ByVal _outFile As String, _
                                ByVal _Key As String, Optional ByVal _Overwrite As Boolean = True) As Boolean
        Dim cryptStream As CryptoStream = Nothing
        Dim infile As FileStream = Nothing
        Dim outfile As FileStream = Nothing
        Dim buffer(4096) As Byte
        Dim bytesread As Integer
        Dim TDES As SymmetricAlgorithm = getProvider()
        Dim Vector(CInt(TDES.BlockSize / 8 - 1)) As Byte
        Dim success As Boolean = False

        Dim key As Byte() = getKey(_Key, TDES.KeySize)
        If IsNothing(key) Then
            Throw New Exception("The encryption/decryption key is not set.")
        End If
        ' check if key min size is acceptable
        If key.Length <> (TDES.KeySize / 8) Then
            Throw New Exception("Key space does not match Symmetric Algorithm key space requirements.")
        End If
        Try
            ' Open the output stream; without _Overwrite it will raise an exception if the file
            '  already exists (NOTE: an exception will be raised if _outFile is locked, too)
            If _Overwrite Then
                outfile = New FileStream(_outFile, FileMode.Create, FileAccess.Write, FileShare.None)
            Else
                outfile = New FileStream(_outFile, FileMode.CreateNew, FileAccess.Write, FileShare.None)
            End If
            infile = File.OpenRead(_inFile)
            Dim inFileInfo As New FileInfo(_inFile)

            TDES.Key = key
            If _CryptDir = CryptDirection.DECRYPT Then
                ' Read first x amount of byte to get the IV from infile and set its value in TDES
                infile.Read(Vector, 0, CInt(TDES.BlockSize / 8))
                TDES.IV = Vector
                cryptStream = New CryptoStream(outfile, TDES.CreateDecryptor, CryptoStreamMode.Write)
            Else
                ' Generate a new IV each encryption
                TDES.GenerateIV()
                ' Write the IV in out file at the first positions
                outfile.Write(TDES.IV, 0, CInt(TDES.BlockSize / 8))
                cryptStream = New CryptoStream(outfile, TDES.CreateEncryptor, CryptoStreamMode.Write)
            End If

            Dim iProgress As Integer = 0
            ' Number of 4096-byte reads between progress events, roughly one per 4,096,000 bytes:
            ' a 10,000,000-byte file gives Ceiling(2.44) = 3, so an event after every third read.
            Dim CurrentProgress As Integer = Convert.ToInt32(Math.Ceiling(inFileInfo.Length / 4096000))

            bytesread = infile.Read(buffer, 0, BUFFSZ)
            Dim totalRead As Long = 0
            Do While bytesread > 0
                totalRead += bytesread
                iProgress += 1
                cryptStream.Write(buffer, 0, bytesread)
                If iProgress >= CurrentProgress Then
                    RaiseEvent CryptFileProgress(totalRead, inFileInfo.Length)
                    iProgress = 0
                End If
                Array.Clear(buffer, 0, buffer.Length)
                bytesread = infile.Read(buffer, 0, BUFFSZ)
            Loop

            cryptStream.FlushFinalBlock()
            success = True
        Catch ex As Exception
        Finally
            If Not IsNothing(cryptStream) Then
                cryptStream.Close()
            End If
            If Not IsNothing(infile) Then
                infile.Close()
            End If
            If Not IsNothing(outfile) Then
                outfile.Close()
            End If
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Accepts either layout Crypt recognises: the hash-and-marker header, or the IV-first layout
    ''' from EncryptFileOLD.
    ''' </summary>
    Public Function DecryptFile(ByVal _inFile As String, ByVal _outFile As String, ByVal _Key As String, Optional ByVal _Overwrite As Boolean = True) As Boolean
        Return CryptFiles(CryptDirection.DECRYPT, _inFile, _outFile, _Key, _Overwrite)
    End Function
    Public Function DecryptFileToMemory(ByVal _inFile As String, ByRef _outStream As MemoryStream, ByVal _Key As String) As Boolean
        Return CryptFileToMemory(CryptDirection.DECRYPT, _inFile, _outStream, _Key)
    End Function

    ''' <summary>
    ''' The output starts with the hash-and-marker header, which only DecryptFile understands.
    ''' </summary>
    Public Function EncryptFile(ByVal _inFile As String, ByVal _outFile As String, ByVal _Key As String, Optional ByVal _Overwrite As Boolean = True) As Boolean
        Return CryptFiles(CryptDirection.ENCRYPT, _inFile, _outFile, _Key, _Overwrite)
    End Function

    ''' <summary>
    ''' For files from EncryptFileOLD; with a file from EncryptFile, its hash header would be read
    ''' as the IV.
    ''' </summary>
    Public Function DecryptFileOLD(ByVal _inFile As String, ByVal _outFile As String, ByVal _Key As String, Optional ByVal _Overwrite As Boolean = True) As Boolean
        Return CryptFilesOLD(CryptDirection.DECRYPT, _inFile, _outFile, _Key, _Overwrite)
    End Function
    Public Function EncryptFileOLD(ByVal _inFile As String, ByVal _outFile As String, ByVal _Key As String, Optional ByVal _Overwrite As Boolean = True) As Boolean
        Return CryptFilesOLD(CryptDirection.ENCRYPT, _inFile, _outFile, _Key, _Overwrite)
    End Function

End Class
