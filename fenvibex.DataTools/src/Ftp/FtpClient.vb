Imports System.Net
Imports System.Threading
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Ftp

'Provides a simple interface for interacting with an FTP server
Public Class FtpClient
    Implements IDisposable

#Region " Native Methods "

    ' Want to convert a file size in bytes to something more user-friendly like
    ' 2590 KB or 3 MB? The following code utilizes the API StrFormatByteSize
    ' in ShlwApi.dll to format a file size in bytes to a suitable format.
    '
    ' The parameters are:
    ' 	LongFileSize			    The file size in bytes.
    '	AlphabeticalByteSizeText	A buffer string to store the formatted size.
    '	BufferSize				    The length of the buffer.
    '
    ' For example, 3595608 bytes would return 3.43 MB.

    Declare Auto Function StrFormatByteSize Lib "Shlwapi.dll" (ByVal fileSize As Long, <MarshalAs(UnmanagedType.LPTStr)> ByVal buffer As StringBuilder, ByVal bufferSize As Integer) As Long

#End Region

#Region " Declarations "

    Private Class DirectoryListing
        Public Enum ListingStyle As Integer
            Unknown = 0
            Unix = 1
            Windows = 2
        End Enum

        ''' <summary>
        ''' Matches "ls -l" style lines. The entry shows either a time (recent files) or a
        ''' four-digit year, never both. The name takes the rest of the line, spaces included.
        ''' </summary>
        Public Shared ReadOnly Unix As New Regex("^(?<dir>[-dl])(?<ownerSec>[-r][-w][-x])(?<groupSec>[-r][-w][-x])(?<everyoneSec>[-r][-w][-x])\s+(?:\d+)\s+(?<owner>\w+)\s+(?<group>\w+)\s+(?<size>\d+)\s+(?<month>\w+)\s+(?<day>\d{1,2})\s+(((?<hour>\d{1,2}):(?<minutes>\d{1,2}))|(?<year>\d{4}))\s+(?<name>.*)$", RegexOptions.IgnoreCase)
        ''' <summary>
        ''' Matches DOS style lines such as "03-07-24 03:15PM &lt;DIR&gt; name" or "03-07-24 03:15PM
        ''' 1024 name". The size group is empty for folders.
        ''' </summary>
        Public Shared ReadOnly Windows As New Regex("^(?<month>\d{1,2})-(?<day>\d{1,2})-(?<year>\d{1,2})\s+(?<hour>\d{1,2}):(?<minutes>\d{1,2})(?<ampm>am|pm)\s+(?<dir>[<]dir[>])?\s+(?<size>\d+)?\s+(?<name>.*)$", RegexOptions.IgnoreCase)

        ''' <summary>
        ''' The first line that fits either pattern decides the style for the whole listing. Unix is
        ''' tested first, so a line that fits both counts as Unix.
        ''' </summary>
        Private Shared Function GetStyle(ByVal responseLines() As String) As ListingStyle
            For Each line As String In responseLines
                If Unix.IsMatch(line.Trim) Then
                    Return ListingStyle.Unix
                ElseIf Windows.IsMatch(line.Trim) Then
                    Return ListingStyle.Windows
                End If
            Next
            Return ListingStyle.Unknown
        End Function

        ''' <summary>
        ''' Returns an empty list for null, empty or blank data, and throws when no line fits either
        ''' format. Lines that do not match, such as a "total" header, are skipped. The split
        ''' character is the first character of Environment.NewLine, and any leftover line feed is
        ''' removed by the Trim below.
        ''' </summary>
        Public Shared Function Parse(ByVal workingFolder As String, ByVal responseData As String, Optional ByVal matchPattern As Regex = Nothing) As SortedList(Of String, FtpItem)
            'Create the collection that will hold the directory listing data
            Dim directoryItems As New SortedList(Of String, FtpItem)

            'If we got back a valid directory listing...
            If Not String.IsNullOrEmpty(responseData) AndAlso responseData.Trim.Length > 0 Then
                'Split the response into lines
                Dim responseLines() As String = responseData.Split(Environment.NewLine)

                'Determine the format of the directory listing (linux/unix vs windows)
                Dim listStyle As ListingStyle = GetStyle(responseLines)

                'If we couldn't determine the type of listing being returned...
                If listStyle = ListingStyle.Unknown Then
                    'Throw an exception
                    Throw New Exception("Directory listing format uknown.")
                Else 'Else we know what we're dealing with and can parse the directory listing
                    'For each line in the directory listing...
                    For Each line As String In responseLines
                        'Trim excess spaces from the line
                        line = line.Trim
                        'Create the FtpItem that will hold this item's information
                        Dim item As New FtpItem(workingFolder, line)

                        'Reprsents the current pattern match
                        Dim m As Match = Nothing

                        'If we're dealing with Unix...
                        If listStyle = ListingStyle.Unix Then
                            'Try a match
                            m = Unix.Match(line)
                        ElseIf listStyle = ListingStyle.Windows Then
                            'Try a match
                            m = Windows.Match(line)
                        End If

                        'If we succesfully found something...
                        If m.Success Then
                            'Get the dir value ('d' or '<dir>')
                            Dim dir As String = IIf(listStyle = ListingStyle.Unix, "d", "<dir>")

                            'Flag if this item is a directory
                            item.IsDirectory = m.Groups("dir").Value.Equals(dir, StringComparison.InvariantCultureIgnoreCase)

                            'Set the item's name
                            item.Name = m.Groups("name").Value

                            'If this item is a file...
                            If Not item.IsDirectory Then
                                'Set the file size
                                item.Size = Long.Parse(m.Groups("size").Value)
                            End If

                            'Get the month, day, and year
                            Dim month As String = m.Groups("month").Value
                            Dim day As String = m.Groups("day").Value
                            ' Unix listings show a time instead of a year for recent entries, so
                            ' the current year is assumed, or the previous one if the date would
                            ' otherwise lie in the future.
                            Dim year As String = Now.Year

                            'If a year is present in the date, update the year value
                            If Not String.IsNullOrEmpty(m.Groups("year").Value) Then
                                ' The Windows pattern allows one or two year digits and the Unix
                                ' pattern four. Parsing to Integer drops leading zeros.
                                year = Integer.Parse(m.Groups("year").Value)
                            End If

                            'if the month is numeric...
                            If IsNumeric(month) Then
                                ' A numeric month comes from Windows listings, giving for example
                                ' "3/7/24". The en-US culture keeps month-first order on any
                                ' machine.
                                item.Created = Date.Parse(month & "/" & day & "/" & year, New System.Globalization.CultureInfo("en-US"))
                            Else 'else month is not numeric
                                ' Unix month names, for example "Mar 7 2024", are read with the
                                ' en-US culture.
                                item.Created = Date.Parse(month & " " & day & " " & year, New System.Globalization.CultureInfo("en-US"))
                            End If
                            If String.IsNullOrEmpty(m.Groups("year").Value) AndAlso item.Created > Now Then
                                item.Created = item.Created.AddYears(-1)
                            End If

                            'Default hours and minutes to '0' if not set
                            Dim hour As Integer = 0
                            ' Hour and minutes stay 0 when the entry shows a year instead of a
                            ' time.
                            If Not String.IsNullOrEmpty(m.Groups("hour").Value) Then hour = Integer.Parse(m.Groups("hour").Value)
                            Dim minutes As Integer = 0
                            If Not String.IsNullOrEmpty(m.Groups("minutes").Value) Then minutes = Integer.Parse(m.Groups("minutes").Value)

                            'Set the pm flag if present
                            If Not String.IsNullOrEmpty(m.Groups("ampm").Value) AndAlso _
                            m.Groups("ampm").Value.ToLower = "pm" AndAlso _
                            hour < 12 Then
                                ' Turns the 12-hour clock into 24 hours: 03:15PM becomes 15:15,
                                ' and 12:xxPM stays 12.
                                hour += 12
                            ElseIf m.Groups("ampm").Value.ToLower = "am" AndAlso hour = 12 Then
                                ' 12:xxAM is just after midnight.
                                hour = 0
                            End If

                            'Add hours and minutes to the items created date/time ('time' value)
                            item.Created = item.Created.AddHours(hour).AddMinutes(minutes)

                            'If no match pattern was specified or if a match pattern was specified and the file matches the pattern...
                            If matchPattern Is Nothing OrElse matchPattern.IsMatch(item.Name) Then
                                ' Directory keys get a "!" prefix so a folder and a file with the
                                ' same name do not collide. Two entries with the same key would
                                ' make Add throw.
                                directoryItems.Add(IIf(item.IsDirectory, "!", "") & item.Name, item)
                            End If
                        End If
                    Next
                End If
            End If

            'Return the parsed directory listing
            Return directoryItems
        End Function
    End Class

    Public Delegate Sub FtpErrorEventHandler(ByVal sender As Object, ByVal e As FtpErrorEventArgs)
    Public Delegate Sub FtpProgressEventHandler(ByVal sender As Object, ByVal e As FtpProgressEventArgs)
    Public Delegate Sub FtpProgressMessageEventHandler(ByVal sender As Object, ByVal e As FtpProgressMessageEventArgs)
    Public Delegate Sub FtpSendCompleteEventHandler(ByVal sender As Object, ByVal e As FtpSendCompleteEventArgs)

#End Region

#Region " Properties "

    'A flag indicating if this object has been disposed
    Private disposed As Boolean = False
    'Gets a flag indicating if this object has been disposed
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me.disposed
        End Get
    End Property
    'The target FTP server
    Private m_ftpServer As String = String.Empty
    'Stores communication data used when connecting to the FTP server
    Private m_ftpRequest As FtpWebRequest = Nothing
    'Used to store FTP login credentials
    Public ReadOnly FtpCredentials As NetworkCredential = Nothing
    'Gets or sets a flag indicating whether or not to raise events; default is TRUE
    Public RaiseEvents As Boolean = True
    'Gets or sets a flag indicating whether or not to use passive (PASV) mode; default is TRUE
    Public UsePassiveMode As Boolean

#End Region

#Region " Event Declarations "

    'Raised when the FtpClient has some information to share which is not data related
    Public Event FtpProgressMessage As FtpProgressMessageEventHandler
    'Provides a method of raising the FtpProgressMessage event
    Protected Sub OnFtpProgressMessage(ByVal e As FtpProgressMessageEventArgs)
        ' Every event method checks RaiseEvents, so one flag silences all notifications.
        If Me.RaiseEvents Then
            RaiseEvent FtpProgressMessage(Me, e)
        End If
    End Sub
    'Raised while sending or getting a file to report incremental progress
    Public Event FtpProgress As FtpProgressEventHandler
    'Provides a method of raising the FtpProgress event
    Protected Sub OnFtpProgress(ByVal e As FtpProgressEventArgs)
        If Me.RaiseEvents Then
            RaiseEvent FtpProgress(Me, e)
        End If
    End Sub
    'Raised when a send is complete.
    Public Event FtpSendComplete As FtpSendCompleteEventHandler
    'Provides a method of raising the FtpSendComplete event
    Protected Sub OnFtpSendComplete(ByVal e As FtpSendCompleteEventArgs)
        If Me.RaiseEvents Then
            RaiseEvent FtpSendComplete(Me, e)
        End If
    End Sub
    'Raised when an error occurs
    Public Event FtpError As FtpErrorEventHandler
    'Provides a method of raising the FtpError event
    Protected Sub OnFtpError(ByVal e As FtpErrorEventArgs)
        ' With RaiseEvents False, errors are not reported either, and the only sign of a failure
        ' is the return value.
        If Me.RaiseEvents Then
            RaiseEvent FtpError(Me, e)
        End If
    End Sub

#End Region

#Region " Construction/Destruction "

    'Initializes this FtpClient object
    Public Sub New(ByVal server As String, ByVal userName As String, ByVal passwd As String)
        Me.m_ftpServer = server 'Set the target FTP server
        ' A blank user name leaves FtpCredentials Nothing. Requests then carry no credentials and
        ' no connection group.
        If Not String.IsNullOrWhiteSpace(userName) Then
            Me.FtpCredentials = New NetworkCredential(userName, passwd)
        End If
        'Set the default connection mode to PASV
        Me.UsePassiveMode = True
    End Sub
    'Initializes this FtpClient object, with an anonymous FTP user
    Public Sub New(ByVal server As String)
        ' Uses the usual anonymous FTP login with an e-mail style password.
        Me.New(server, "anonymous", "me@the.net")
    End Sub

#End Region

#Region " Public Methods "

    'Downloads a remote FTP file to a local file
    Public Function GetFile(ByVal remotePath As String, ByVal remoteFileName As String, ByVal saveToFile As FileInfo, Optional ByVal keepAlive As Boolean = False) As Boolean
        'Get the URI for the file to download
        Dim ftpUri As Uri = getUri(remotePath, remoteFileName)

        'Create a WebReqest (FtpWebRequest) object to determine how large the target file is
        Dim fileSizeRequest As FtpWebRequest = createRequest(ftpUri, "SIZE", True)

        'Get the target file's size
        Dim fileSizeResponse As FtpWebResponse = CType(fileSizeRequest.GetResponse(), FtpWebResponse)
        ' ContentLength of the SIZE reply holds the remote file size. It is used for progress
        ' reporting and stays 0 or below when unknown, which turns progress events off.
        Dim remoteFileSize As Long = fileSizeResponse.ContentLength
        ' The SIZE reply stream is drained and closed before the download request is created.
        Dim sr As New StreamReader(fileSizeResponse.GetResponseStream())
        sr.ReadToEnd()
        sr.Close()
        fileSizeResponse.Close()

        'Raise a progress event
        OnFtpProgress(New FtpProgressEventArgs(0, remoteFileSize))

        'Create a new WebRequest object to do the FTP file transfer
        m_ftpRequest = createRequest(ftpUri, WebRequestMethods.Ftp.DownloadFile, keepAlive)

        'Do the transfer
        Dim state As FtpState = Me.GetFile(saveToFile, remoteFileSize)

        ' Failures of SIZE or of the transfer are not caught here. They reach the caller as
        ' exceptions, unlike the listing, delete and working folder methods.
        Return state.Success
    End Function
    'Sends a local file to the FTP server
    Public Function SendFile(ByVal remotePath As String, ByVal localFile As FileInfo, Optional ByVal createPathIfNeeded As Boolean = True) As Boolean
        Dim result As FtpState = Nothing
        ' This overload always closes the connection after the upload.
        Return Me.SendFile(remotePath, localFile, createPathIfNeeded, result, False)
    End Function
    ''' <summary>
    ''' If folder creation fails, result keeps the empty "STOR" state and is not replaced. Otherwise
    ''' the inner SendFile swaps in its own state object.
    ''' </summary>
    Public Function SendFile(ByVal remotePath As String, ByVal localFile As FileInfo, ByVal createPathIfNeeded As Boolean, ByRef result As FtpState, Optional ByVal keepAlive As Boolean = False) As Boolean
        'Notify listeners of the transfer progress
        OnFtpProgress(New FtpProgressEventArgs(0, localFile.Length))

        'Set an emtpy FtpState object
        result = New FtpState("STOR")

        'Default to success
        Dim success As Boolean = True

        'Create the remote path if requested
        If createPathIfNeeded Then success = createRemotePath(remotePath, True)

        'If the remote path was created or if pathCreation wasn't requested...
        If success Then
            'Get the URI to send to
            Dim ftpUri As Uri = getUri(remotePath, localFile.Name)

            'Create a WebReqest object to send the request with
            m_ftpRequest = createRequest(ftpUri, WebRequestMethods.Ftp.UploadFile, keepAlive)

            'Do the send
            SendFile(localFile, result)

            success = result.Success
        End If

        Return success
    End Function
    'Disconnects the WebRequest communication
    Public Sub Disconnect()
        ' Aborting cancels a pending transfer, and clearing the field makes a second call do
        ' nothing.
        If Me.m_ftpRequest IsNot Nothing Then
            Me.m_ftpRequest.Abort()

            Try
            Finally
                Me.m_ftpRequest = Nothing
            End Try
        End If
    End Sub
    'Sends multiple local files to the FTP server
    Public Function SendFiles(ByVal remotePath As String, ByVal localFiles() As String, Optional ByVal _CreatePathIfNeeded As Boolean = True) As Boolean
        'Default to success
        Dim success As Boolean = True

        'Create the remote path if requested
        If _CreatePathIfNeeded Then success = createRemotePath(remotePath, True)

        'If the remote path was created or if path creation wasn't requested...
        If success Then
            'For each file to send...
            For i As Integer = 0 To localFiles.Length - 1
                ' Only the file name reaches the server. Local folders are not recreated remotely.
                Dim file As New FileInfo(localFiles(i))

                'Get the URI to send to
                Dim ftpUri As Uri = getUri(remotePath, file.Name)

                'Create a WebReqest object to send the request with
                Dim req As FtpWebRequest = createRequest(ftpUri, WebRequestMethods.Ftp.UploadFile, (i < localFiles.Length - 1))
                m_ftpRequest = req

                'Do the send
                Dim state As New FtpState("STOR")
                SendFile(file, state)

                success = success AndAlso state.Success
                ' Stops at the first failed file, and the remaining files are not sent. An
                ' exception from SendFile propagates instead of returning False. An empty array
                ' returns True.
                If Not success Then Exit For
            Next
        End If

        Return success
    End Function
    'Gets the Current Working Folder on the FTP server
    Public Function GetWorkingFolder(ByVal remotePath As String, ByRef workingFolder As String, Optional ByVal keepAlive As Boolean = False) As Boolean
        'Default to failure
        Dim success As Boolean = False

        Try
            'Get the URI
            Dim ftpUri As Uri = getUri(remotePath, "")

            'Create the request
            Dim req As FtpWebRequest = createRequest(ftpUri, WebRequestMethods.Ftp.PrintWorkingDirectory, keepAlive)

            'Create the response object. This sends the request
            Dim response As FtpWebResponse = CType(req.GetResponse(), FtpWebResponse)

            'Store the working folder
            workingFolder = response.StatusDescription

            'If we got a response...
            If Not String.IsNullOrEmpty(workingFolder) Then
                'Parse out the current working folder from the response string
                workingFolder = workingFolder.Substring(workingFolder.IndexOf("""") + 1, workingFolder.LastIndexOf("""") - workingFolder.IndexOf("""") - 1)
            End If

            'Close the response object
            response.Close()

            'Set the success flag
            success = True
        Catch ex As Exception
            OnFtpError(New FtpErrorEventArgs("An error occurred while trying to retrieve the current working folder.", ex, Nothing))
        End Try

        Return success
    End Function
    'Attempts to delete a file from the FTP server
    Public Function DeleteRemoteFile(ByVal remotePath As String, ByVal remoteFileName As String, Optional ByVal keepAlive As Boolean = False) As Boolean
        'Default to failure
        Dim success As Boolean = False

        Try
            'Get the URI
            Dim ftpUri As Uri = getUri(remotePath, remoteFileName)

            'Create the request
            Dim req As FtpWebRequest = createRequest(ftpUri, WebRequestMethods.Ftp.DeleteFile, keepAlive)

            'Create the response object. This sends the request
            Dim response As FtpWebResponse = CType(req.GetResponse(), FtpWebResponse)

            'Close the response object -- we don't really need it
            response.Close()

            'Set the success flag
            success = True
        Catch ex As Exception
            ' Any exception returns False and raises FtpError instead of throwing.
            OnFtpError(New FtpErrorEventArgs("An error occurred while trying to retrieve the current working folder.", ex, Nothing))
        End Try

        Return success
    End Function
    'Attempts to get a directory listing of a folder
    Public Function GetDirectoryListing(ByVal remotePath As String, ByVal keepAlive As Boolean, ByRef directoryListing As SortedList(Of String, FtpItem), Optional ByVal matchRegEx As String = Nothing) As Boolean
        Dim success As Boolean = False
        Dim state As FtpState = Nothing
        Try
            'Get the URI
            Dim ftpUri As Uri = getUri(remotePath, "")

            'Create the request
            m_ftpRequest = createRequest(ftpUri, WebRequestMethods.Ftp.ListDirectoryDetails, keepAlive)

            'Create a state object
            state = New FtpState("LIST")
            state.Request = Me.m_ftpRequest
            state.WorkingFolder = remotePath
            If Not String.IsNullOrEmpty(matchRegEx) Then
                state.MatchPattern = New Regex(matchRegEx, RegexOptions.IgnoreCase)
            End If

            Dim evt As ManualResetEvent = state.OperationComplete

            OnFtpProgressMessage(New FtpProgressMessageEventArgs("Connecting to the FTP server...", state))
            m_ftpRequest.BeginGetResponse(New AsyncCallback(AddressOf Me.EndGetStreamCallback), state)
            ' Blocks without a timeout until a callback sets the event. ReadWriteTimeout bounds
            ' only reading and writing the streams.
            evt.WaitOne()

            'Throw an exception if we had one
            If state.OperationException IsNot Nothing Then
                ' Rethrown into the Catch below, so a failed listing is reported through FtpError
                ' and returns False. directoryListing is then left as the caller passed it.
                Throw state.OperationException
            End If

            'Check for success
            success = state.StatusCode = FtpStatusCode.ClosingData
            state.Success = success

            'Inform the caller of the action, success or failure
            If success Then
                OnFtpProgressMessage(New FtpProgressMessageEventArgs("FTP completed successfully!", state))
            Else
                OnFtpProgressMessage(New FtpProgressMessageEventArgs("FTP completed with error(s).", state))
            End If
            evt.Close()

            'Return the directory listing
            directoryListing = state.DirectoryListing
        Catch ex As Exception
            OnFtpError(New FtpErrorEventArgs("An error occurred trying to get a directory listing.", ex, state))
        End Try
        Return success
    End Function
    'Formats a file size (in bytes) into a user-friendly string (like 2.33 KB or 4.2 MB)
    Public Shared Function FormatFileSize(ByVal sizeInBytes As Long) As String
        ' The buffer capacity is passed as its length, so the native call writes at most that many
        ' characters.
        Dim szTransfer As New StringBuilder(11)
        Try
            StrFormatByteSize(sizeInBytes, szTransfer, szTransfer.Capacity)
        Catch ex As DllNotFoundException
            ' No Shlwapi (Mono): bytes, else KB, MB, GB or TB with three significant digits, as Shlwapi writes them.
            Dim units() As String = {"bytes", "KB", "MB", "GB", "TB"}
            Dim size As Double = sizeInBytes, u As Integer = 0
            While size >= 1024 AndAlso u < units.Length - 1
                size /= 1024
                u += 1
            End While
            Return If(u = 0, sizeInBytes & " bytes", size.ToString(If(size < 10, "0.00", If(size < 100, "0.0", "0"))) & " " & units(u))
        End Try
        Return szTransfer.ToString
    End Function

#End Region

#Region " Private Methods "

    'Called when GetFile, SendFile, or GetDirectoryListing start their connection operation
    Private Sub EndGetStreamCallback(ByVal ar As IAsyncResult)
        ' Runs on a thread pool thread, so events raised from here reach handlers on that thread.
        Dim state As FtpState = CType(ar.AsyncState, FtpState)

        'Declare a read stream (will be null if we are creating a directory)
        Dim readStream As Stream = Nothing

        'Declare a write stream (will be null if we are creating a directory)
        Dim writeStream As Stream = Nothing

        'Declare a canceled flag
        Dim canceled As Boolean = False

        'Declare a response object. This will be null depending on our WebRequestMethod
        Dim response As FtpWebResponse = Nothing

        Try
            'Inform listeners of our progress
            If state.LocalFile IsNot Nothing Then
                OnFtpProgressMessage(New FtpProgressMessageEventArgs("Transferring: " & state.LocalFile.FullName, state))
            End If

            'Create the buffer that will receive data from the stream
            Dim buffer(2047) As Byte

            'Create a local variable to store the total bytes read
            Dim totalBytes As Long = 0

            'Create a local variable that represents the current block size
            Dim bytesRead As Integer = 0

            'Create a local variable that stores the file size
            Dim transferSize As Long = 0

            'A "write" is being performed
            If state.WebRequestMethod = WebRequestMethods.Ftp.UploadFile Then
                'Get a reference to the write stream -- which will be the write stream on the FtpState object
                'If we are performing a directory list operation, this value will (rightfully always) be null
                writeStream = state.Request.EndGetRequestStream(ar)

                'Open the local file and get a reference to its read stream
                'If we are performing a create directory operation, this value will (rightfully always) be null
                readStream = File.OpenRead(state.LocalFile.FullName)

                'Get the inbound transfer size
                transferSize = readStream.Length
            ElseIf state.WebRequestMethod = WebRequestMethods.Ftp.DownloadFile Then
                'Get a reference to the response stream
                response = CType(state.Request.EndGetResponse(ar), FtpWebResponse)

                'Get a reference to the read stream -- which will be the response stream from the FTP server
                readStream = response.GetResponseStream

                'Create a local file to hold the downloaded data, and get its write stream
                writeStream = File.Create(state.LocalFile.FullName)

                'Get the size of the file from the file object
                transferSize = state.RemoteFileSize
            ElseIf state.WebRequestMethod = WebRequestMethods.Ftp.ListDirectoryDetails Then
                'Get a reference to the response stream
                response = CType(state.Request.EndGetResponse(ar), FtpWebResponse)

                'Get a reference to the read stream -- which will be the response stream from the FTP server
                readStream = response.GetResponseStream
                ' The listing is decoded as UTF-8, so file names in other encodings may come out
                ' altered.
                Dim r As New StreamReader(readStream, System.Text.Encoding.UTF8)
                Dim d As String = r.ReadToEnd
                r.Close()

                'Parse the directory listing and set the state's directory listing object
                state.DirectoryListing = FtpClient.DirectoryListing.Parse(state.WorkingFolder, d, state.MatchPattern)
            Else
                ' Any other method ends here, and the exception reaches the caller through
                ' OperationException.
                Throw New System.InvalidOperationException("A WebRequest of type '" & state.WebRequestMethod & "' is not supported by FtpClient.")
            End If

            ' Only uploads and downloads set LocalFile. A listing was already read completely
            ' above.
            If state.LocalFile IsNot Nothing Then
                Do
                    'Read a block of bytes from the read stream
                    bytesRead = readStream.Read(buffer, 0, 2048)

                    'Write the bytes to the file system
                    writeStream.Write(buffer, 0, bytesRead)

                    'Increment the total bytes read
                    totalBytes += bytesRead

                    'Notify listeners of our progress
                    If transferSize > 0 Then OnFtpProgress(New FtpProgressEventArgs(totalBytes, transferSize))
                Loop While bytesRead <> 0 AndAlso Not canceled
            End If

            'Flush the stream
            If writeStream IsNot Nothing Then
                ' Set to Nothing after closing so the Finally block does not close it a second
                ' time.
                writeStream.Flush()
                writeStream.Close()
                writeStream.Dispose()
                writeStream = Nothing
            End If

            'Close the read stream
            Try
                If readStream IsNot Nothing Then
                    readStream.Close()
                    readStream.Dispose()
                    readStream = Nothing
                End If
            Catch
            End Try

            'Check to see if a response is available (it will be null if we were performin a "write")
            If response IsNot Nothing Then
                'A response is avaialbe -- we need to update the state object and
                'set the completion event since we will not be doing thw writing op
                state.StatusDescription = response.StatusDescription
                ' For downloads and listings the response is already the final one here, so the
                ' event can be set now. Its status code is what the callers compare with
                ' ClosingData.
                state.StatusCode = response.StatusCode
                state.OperationComplete.Set()
            Else
                'This was a write operation, so we now need to get a response
                state.Request.BeginGetResponse(New AsyncCallback(AddressOf EndGetResponseCallback), state)
            End If
        Catch ex As WebException
            ' Every failure path stores the exception and sets the completion event. Without the
            ' Set, the thread blocked in WaitOne would never wake.
            state.OperationException = ex
            state.OperationComplete.Set()
            canceled = True
        Catch ex As Exception
            state.OperationException = ex
            state.OperationComplete.Set()
            canceled = True
        Finally
            Try
                If writeStream IsNot Nothing Then
                    writeStream.Close()
                End If
            Catch ex As Exception
                ' A close error is recorded only if no earlier error was stored, so the first
                ' cause is the one the caller sees.
                If state.OperationException Is Nothing Then state.OperationException = ex
            End Try
            Try
                If readStream IsNot Nothing Then
                    readStream.Close()
                End If
            Catch ex As Exception
                If state.OperationException Is Nothing Then state.OperationException = ex
            End Try
            If writeStream IsNot Nothing Then writeStream.Dispose()
            If readStream IsNot Nothing Then readStream.Dispose()
            If response IsNot Nothing Then
                response.Close()
                response = Nothing
            End If
        End Try
    End Sub
    'Processes the response from the FTP server after a file write operation is complete
    Private Sub EndGetResponseCallback(ByVal ar As IAsyncResult)
        Dim state As FtpState = CType(ar.AsyncState, FtpState)
        Dim response As FtpWebResponse = Nothing
        Try
            ' Called only for uploads, after the request stream has been closed.
            response = CType(state.Request.EndGetResponse(ar), FtpWebResponse)
            response.Close()
            state.StatusDescription = response.StatusDescription
            state.StatusCode = response.StatusCode
            state.OperationComplete.Set()
        Catch ex As Exception
            state.OperationException = ex
            state.OperationComplete.Set()
        End Try
    End Sub
    'Does the work of GetFile (called by the public GetFile method)
    Private Function GetFile(ByVal saveToFile As FileInfo, ByVal remoteFileSize As Long) As FtpState
        'Declare a success flag
        Dim success As Boolean = False

        'Create the state object
        Dim state As New FtpState("RETR")
        state.Request = m_ftpRequest
        state.LocalFile = saveToFile
        state.RemoteFileSize = remoteFileSize

        'Create the file's state object, and the state object's synchronization event. This will be signaled when the operation is complete
        Dim evt As ManualResetEvent = state.OperationComplete
        'Attached to event and call the async method to get the file -- EndGetStreamCallback will be called when the getFile is complete,
        'at which time the state object's completion event will be set
        OnFtpProgressMessage(New FtpProgressMessageEventArgs("Connecting to the FTP server...", state))
        ' EndGetStreamCallback creates the local file and copies the data into it.
        m_ftpRequest.BeginGetResponse(New AsyncCallback(AddressOf EndGetStreamCallback), state)
        'Wait for the getFile operation to complete (wait for the event to be set in EndGetStreamCallback)
        evt.WaitOne()

        'Throw an exception if we had one
        If state.OperationException IsNot Nothing Then
            ' Download failures are rethrown unchanged to the public GetFile caller.
            Throw state.OperationException
        End If

        'Check for success
        success = state.StatusCode = FtpStatusCode.ClosingData
        state.Success = success

        'Inform the caller of the action, success or failure
        If success Then
            OnFtpProgressMessage(New FtpProgressMessageEventArgs("FTP completed successfully!", state))
        Else
            OnFtpProgressMessage(New FtpProgressMessageEventArgs("FTP completed with error(s).", state))
        End If
        evt.Close()

        Return state
    End Function
    'Does the work of SendFile (called by the public SendFile method)
    Private Sub SendFile(ByVal localFile As FileInfo, ByRef state As FtpState)
        'Declare a success flag
        Dim success As Boolean = False

        'Create the state object
        state = New FtpState("STOR")
        ' Replaces the state passed in, so the caller receives this new object.
        state.Request = Me.m_ftpRequest
        state.LocalFile = localFile

        'Create the file's state object, and the state object's synchronization event.
        'This will be signaled when the operation is complete
        Dim evt As ManualResetEvent = state.OperationComplete
        'Attached to event and call the async method to send the file -- 
        'EndGetStreamCallback will be called when the getFile is complete,
        'at which time the state object's completion event will be set
        OnFtpProgressMessage(New FtpProgressMessageEventArgs("Connecting to the FTP server...", state))
        ' Uploads start with the request stream, while downloads and listings start with the
        ' response.
        m_ftpRequest.BeginGetRequestStream(New AsyncCallback(AddressOf EndGetStreamCallback), state)
        evt.WaitOne()

        'Throw an exception if we had one
        If state.OperationException IsNot Nothing Then
            ' Upload failures are wrapped, and the server error is kept as the inner exception.
            Throw New Exception("Error sending file(s).", state.OperationException)
        End If

        'Check for success
        success = state.StatusCode = FtpStatusCode.ClosingData
        state.Success = success

        'Inform the caller of the action, success or failure
        If success Then
            OnFtpProgressMessage(New FtpProgressMessageEventArgs("FTP completed successfully!", state))
        Else
            OnFtpProgressMessage(New FtpProgressMessageEventArgs("FTP completed with error(s).", state))
        End If

        evt.Close()
    End Sub
    'Creates a remote path on an FTP server
    Private Function createRemotePath(ByVal remotePath As String, ByVal keepAlive As Boolean) As Boolean
        Dim success As Boolean = False
        OnFtpProgressMessage(New FtpProgressMessageEventArgs("Checking remote path...", Nothing))

        'Clean up the path
        Dim workingPath As String = remotePath
        ' Removes one leading and one trailing slash only. A path of "/" or "" needs no folder and
        ' returns True without contacting the server.
        If workingPath.StartsWith("/") Then workingPath = workingPath.Substring(1, workingPath.Length - 1)
        If workingPath.EndsWith("/") Then workingPath = workingPath.Substring(0, workingPath.Length - 1)

        'Determine if the path is more than just a root path
        If String.IsNullOrWhiteSpace(workingPath) Then
            Return True
        End If

        'Split the remote path into its individual parts
        Dim pathParts() As String = workingPath.Split(New String() {"/"}, StringSplitOptions.RemoveEmptyEntries)

        'Get the starting point
        Dim parentPath As String = IIf(remotePath.StartsWith("/"), "/", "")

        'For each folder in the remote path...
        For i As Integer = 0 To pathParts.Length - 1
            Dim ftpUri As Uri = getUri(parentPath, "")

            'Attempt to get a directory listing of the current folder
            Dim workingFolder As New SortedList(Of String, FtpItem)
            ' Lists the parent with an anchored, escaped, case-insensitive pattern, so only an
            ' entry with exactly this name counts. The connection is kept alive for every level
            ' except the last one, unless the caller asked for keep-alive.
            Dim parentIsAvailable As Boolean = GetDirectoryListing(parentPath, keepAlive OrElse i < pathParts.Length - 1, workingFolder, "^" & Regex.Escape(pathParts(i).Trim) & "$")

            ' Exactly one match means the name already exists. In every other case, including a
            ' failed listing, MakeDirectory is tried. A refusal from the server throws out of this
            ' method to the caller of SendFile or SendFiles.
            If Not (parentIsAvailable AndAlso workingFolder.Count = 1) Then
                ftpUri = getUri(parentPath, pathParts(i))
                Dim response As FtpWebResponse = CType(createRequest(ftpUri, WebRequestMethods.Ftp.MakeDirectory, (keepAlive OrElse i < pathParts.Length - 1)).GetResponse(), FtpWebResponse)
                ' 257 (PathnameCreated) is the only reply counted as a created folder.
                success = response.StatusCode = FtpStatusCode.PathnameCreated
                response.Close()
            Else
                success = True
            End If

            If success Then
                ' Builds the parent for the next level. "/a/b" is checked as "/", then "/a/", then
                ' "/a/b/".
                parentPath += pathParts(i) & "/"
            Else
                Exit For
            End If
        Next

        Return success
    End Function
    'Gets and Uri (and correctly formats the path depending on leading "/"
    Private Function getUri(ByVal remotePath As String, ByVal fileName As String) As Uri
        Dim path As String = "/"

        If remotePath <> Nothing AndAlso remotePath.Length > 0 Then
            If remotePath.StartsWith("/") Then
                path += "%2f"
                If path.Length > 1 Then path += remotePath.Substring(1, remotePath.Length - 1)
            Else
                path += remotePath
            End If
            If Not path.EndsWith("/") Then path += "/"
        End If

        'Create the URI to transfer the file to
        Return New Uri("ftp://" & Me.m_ftpServer & path & fileName.Replace("#", "%23").Replace("?", "%3F"))
    End Function
    'Creates a web request for file/folder transfer
    Private Function createRequest(ByVal ftpUri As Uri, ByVal WebRequestMethod As String, ByVal keepAlive As Boolean) As FtpWebRequest
        OnFtpProgressMessage(New FtpProgressMessageEventArgs("Creating the FTP request...", Nothing))
        Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(ftpUri), FtpWebRequest)
        ftpRequest.Method = WebRequestMethod
        ftpRequest.Credentials = Me.FtpCredentials
        ftpRequest.UsePassive = Me.UsePassiveMode
        ftpRequest.KeepAlive = keepAlive
        ' Binary mode transfers bytes unchanged.
        ftpRequest.UseBinary = True
        ' No proxy is used, so requests go straight to the server.
        ftpRequest.Proxy = Nothing
        If Me.FtpCredentials IsNot Nothing Then
            ' Requests made with the same credential object share a connection group. This lets
            ' keep-alive requests reuse one pooled connection.
            ftpRequest.ConnectionGroupName = Me.FtpCredentials.GetHashCode.ToString
        End If
        ' 300000 ms is five minutes for each stream read or write.
        ftpRequest.ReadWriteTimeout = 300000
        Return ftpRequest
    End Function

#End Region

#Region "IDisposable Implementation"

    'Disposes of resources
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' SuppressFinalize follows the explicit cleanup, so none remains for the garbage
        ' collector.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    'Disposes of this object's resources
    Public Overloads Sub Dispose(ByVal disposeManaged As Boolean)
        ' The idea here is that Dispose(Boolean) knows whether it is being 
        ' called to do explicit cleanup (the Boolean is true) versus being called
        ' due to a garbage collection (the Boolean is false). This distinction is 
        ' useful because, when being disposed explicitly, the Dispose(Boolean) method 
        ' can safely execute code using reference type fields that refer to other objects 
        ' knowing for sure that these other objects have not been finalized or disposed of 
        ' yet, whereas when the Dispose(Boolean) method is called during garbage collection 
        ' (Boolean is false) references to other objects should not be encountered
        If Not Me.disposed Then
            ' Disconnect runs only on explicit disposal. The flag is set either way, so later
            ' calls do nothing.
            If disposeManaged Then
                ' Dispose managed resources
                Me.Disconnect()
            End If
            Me.disposed = True
        End If
    End Sub

#End Region

End Class

End Namespace
