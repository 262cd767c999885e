' Carries the inputs and outcome of one FTP operation as a single object that can be passed around
' and read afterwards. The constructor fixes the web request method and leaves it read-only. The
' request, local file, match pattern and working folder are set by the caller, and success,
' status, exception, remote size and listing hold results. OperationComplete is a ManualResetEvent
' that starts unsignaled, so a thread waiting on it blocks until some code sets it.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Text.RegularExpressions

Namespace Ftp
Public Class FtpState

#Region "Public Properties"

    Public Property MatchPattern As Regex
    Public Property WorkingFolder As String
    ''' <summary>
    ''' Entries are kept in key order. SortedList.Add throws if the key is already present, so
    ''' duplicate names need a check or indexer assignment.
    ''' </summary>
    Public Property DirectoryListing As SortedList(Of String, FtpItem)
    Public ReadOnly Property WebRequestMethod As String
        Get
            Return m_WebRequestMethod
        End Get
    End Property

    ''' <summary>
    ''' Nothing in this class sets or resets the event. Once it is set, every waiter passes until it
    ''' is reset.
    ''' </summary>
    Public ReadOnly Property OperationComplete() As ManualResetEvent
        Get
            Return m_wait
        End Get
    End Property

    Public Property Success() As Boolean
        Get
            Return m_success
        End Get
        Set(ByVal value As Boolean)
            m_success = value
        End Set
    End Property

    Public Property Request() As FtpWebRequest
        Get
            Return m_request
        End Get
        Set(ByVal value As FtpWebRequest)
            m_request = value
        End Set
    End Property

    Public Property LocalFile() As FileInfo
        Get
            Return m_fileInfo
        End Get
        Set(ByVal value As FileInfo)
            m_fileInfo = value
        End Set
    End Property

    Public Property OperationException() As Exception
        Get
            Return m_operationException
        End Get
        Set(ByVal value As Exception)
            m_operationException = value
        End Set
    End Property

    Public Property StatusDescription() As String
        Get
            Return m_status
        End Get
        Set(ByVal value As String)
            m_status = value
        End Set
    End Property


    Public Property StatusCode() As FtpStatusCode
        Get
            Return m_statusCode
        End Get
        Set(ByVal value As FtpStatusCode)
            m_statusCode = value
        End Set
    End Property

    Public Property RemoteFileSize() As Long
        Get
            Return m_RemoteFileSize
        End Get
        Set(value As Long)
            m_RemoteFileSize = value
        End Set
    End Property

#End Region

#Region "Private Members"

    Private m_success As Boolean
    Private m_wait As ManualResetEvent
    Private m_request As FtpWebRequest
    Private m_fileInfo As FileInfo
    ''' <summary>
    ''' Starts as Nothing, so a failure shows up here only if one is assigned.
    ''' </summary>
    Private m_operationException As Exception = Nothing
    Private m_status As String
    Private m_statusCode As FtpStatusCode
    Private m_WebRequestMethod As String
    Private m_RemoteFileSize As Long

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Success starts False and DirectoryListing starts as an empty list, so readers can enumerate
    ''' the listing without a null check.
    ''' </summary>
    Public Sub New(_WebRequestMethod As String)
        m_wait = New ManualResetEvent(False)
        m_success = False
        m_WebRequestMethod = _WebRequestMethod
        DirectoryListing = New SortedList(Of String, FtpItem)
    End Sub

#End Region

End Class
End Namespace
