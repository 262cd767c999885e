' Validates email addresses against one regular expression and opens the system's default mail
' client with a prefilled message by launching a mailto URI through the shell. Each address is
' checked before it is used. Subject and body are percent-encoded so their text cannot break the
' URI's query.
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Text

Public Module EmailFunctions

    Public Const EmailRegexPattern As String = "^[a-zA-Z0-9](?:[\w\.\-\'\+]*[a-zA-Z0-9])?@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"

    ''' <summary>
    ''' A Nothing address returns False instead of throwing.
    ''' </summary>
    Public Function ValidateEmailAddress(address As String) As Boolean
        If address Is Nothing Then Return False
        Return Regex.IsMatch(address, EmailRegexPattern)
    End Function

    ''' <summary>
    ''' Checks only the address part and ignores the display name.
    ''' </summary>
    Public Function ValidateEmailAddress(address As MailAddress) As Boolean
        Return ValidateEmailAddress(address.Address)
    End Function


    ''' <summary>
    ''' Opens the system's Default Email client with the specified parameters.
    ''' </summary>
    ''' <remarks>
    ''' Doesn't require a Simple-MAPI client to be installed.
    ''' </remarks>
    Public Class DefaultEmailClient

        Public Shared Sub OpenNewEmail(_ToAddress As String, _Subject As String, _Body As String, Optional _CcAddress As String = Nothing, Optional _BccAddress As String = Nothing)


            Dim mailTo As New StringBuilder("mailto:")

            If Not ValidateEmailAddress(_ToAddress) Then Throw New ArgumentException("The ToAddress specified is invalid.")
            mailTo.Append(_ToAddress)

            mailTo.Append("?subject=")
            mailTo.Append(formatText(_Subject))

            ' Check the Cc address if specified
            If _CcAddress <> Nothing Then
                mailTo.Append("&cc=")
                If Not ValidateEmailAddress(_CcAddress) Then Throw New ArgumentException("The CcAddress address specified is invalid.")
                mailTo.Append(_CcAddress)
            End If

            ' Check the Bcc address if specified
            If _BccAddress <> Nothing Then
                mailTo.Append("&bcc=")
                If Not ValidateEmailAddress(_BccAddress) Then Throw New ArgumentException("The BccAddress address specified is invalid.")
                mailTo.Append(_BccAddress)
            End If

            mailTo.Append("&body=")
            mailTo.Append(formatText(_Body))

            ' Launch the thing.
            Dim proc As New Process With {
                .StartInfo = New System.Diagnostics.ProcessStartInfo With {
                    .FileName = mailTo.ToString,
                    .UseShellExecute = True,
                    .RedirectStandardOutput = False,
                    .WindowStyle = ProcessWindowStyle.Normal,
                    .ErrorDialog = True
                }
            }

            ' With UseShellExecute, the shell passes the mailto URI to whatever program is
            ' registered for it. Dispose only frees this Process object, not the mail client that
            ' was launched.
            proc.Start()
            proc.Dispose()

        End Sub

        ''' <summary>
        ''' "%" is escaped first so that escapes added later are not escaped again. CRLF is replaced
        ''' before a lone CR or LF, so each pair becomes one %0D%0A. A Nothing subject or body
        ''' throws here.
        ''' </summary>
        Private Shared Function formatText(s As String) As String
            Return s.Replace("%", "%25").Replace(vbCrLf, "%0D%0A").Replace(vbCr, "%0D%0A").Replace(vbLf, "%0D%0A").Replace("#", "%23").Replace("&", "%26").Replace("?", "%3F").Replace("=", "%3D")
        End Function

    End Class

End Module


''' <summary>
''' Pairs an attachment's raw bytes with the file name it should carry.
''' </summary>
Public Class MailAttachment
    Public Property Data As Byte()
    Public Property FileName As String
End Class
