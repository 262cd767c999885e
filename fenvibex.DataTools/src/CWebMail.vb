' Sends one SMTP message built from stored settings. Subject and body live directly on the wrapped
' MailMessage. Sender, recipient, display names and server stay in fields and are applied only
' when Send runs, which rebuilds From and To each time before handing the message to an
' SmtpClient. Failures reach the caller as exceptions, not as a False result.
Imports System.Net.Mail

Public Class CWebMail

    Private m_sTo As String = ""
    Private m_sFrom As String = ""
    Private m_sServer As String
    Private m_sFromName As String
    Private m_sToName As String

    ''' <summary>
    ''' Every constructor creates this message, and Subject, Body and Send all go through it, so it
    ''' is set from construction on.
    ''' </summary>
    Private m_MailMessage As System.Net.Mail.MailMessage

    Public ReadOnly Property Message() As System.Net.Mail.MailMessage
        Get
            Return m_MailMessage
        End Get
    End Property

    Public Property [To]() As String
        Get
            Return m_sTo
        End Get
        Set(ByVal Value As String)
            m_sTo = Value
        End Set
    End Property
    Public Property ToName() As String
        Get
            Return m_sToName
        End Get
        Set(ByVal Value As String)
            m_sToName = Value
        End Set
    End Property
    Public Property From() As String
        Get
            Return m_sFrom
        End Get
        Set(ByVal Value As String)
            m_sFrom = Value
        End Set
    End Property
    Public Property FromName() As String
        Get
            Return m_sFromName
        End Get
        Set(ByVal Value As String)
            m_sFromName = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return Message.Subject
        End Get
        Set(ByVal Value As String)
            Message.Subject = Value
        End Set
    End Property
    Public Property Body() As String
        Get
            Return Message.Body
        End Get
        Set(ByVal Value As String)
            Message.Body = Value
        End Set
    End Property
    Public Property Server() As String
        Get
            Return m_sServer
        End Get
        Set(ByVal Value As String)
            m_sServer = Value
        End Set
    End Property

    Public Function Send() As Boolean

        Dim sToName As String = "", sFromName As String = "", blnSuccess As Boolean

        Try

            ' In VB, comparing a string with <> Nothing treats an empty string as Nothing too, so
            ' an empty display name also falls back to "".
            If m_sToName <> Nothing Then sToName = m_sToName
            If m_sFromName <> Nothing Then sFromName = m_sFromName

            Using objSmtpMail As New System.Net.Mail.SmtpClient()

            ' Only specify the smtp email server name if we were given one.
            If m_sServer <> Nothing Then objSmtpMail.Host = m_sServer

            ' MailAddress throws on an empty or malformed address, and m_sTo and m_sFrom start as
            ' "", so both must be set before sending.
            Message.From = New MailAddress(m_sFrom, sFromName)
            ' Clearing the list first keeps repeated Send calls from piling up recipients from
            ' earlier sends.
            Message.To.Clear()
            Message.To.Add(New MailAddress(m_sTo, sToName))

            ' Send mail
            objSmtpMail.Send(Message)
            End Using

            ' Reached only when sending did not throw, so any value this method returns is True.
            blnSuccess = True

        Catch objException As Exception

            Throw (objException)

        Finally

        End Try

        Return blnSuccess

    End Function

    Public Sub New()
        m_MailMessage = New System.Net.Mail.MailMessage
    End Sub

    Public Sub New(ByVal _sSender As String, ByVal _sReceive As String, ByVal _sSubject As String, ByVal _sBody As String, ByVal _sServer As String)

        ' Only this constructor trims and lowercases the server name; the Server setter stores its
        ' value as given.
        m_sServer = Trim(LCase(_sServer))

        m_MailMessage = New System.Net.Mail.MailMessage
        From = _sSender
        [To] = _sReceive

        With m_MailMessage
            .Subject = _sSubject
            .Body = _sBody
        End With

    End Sub

End Class
