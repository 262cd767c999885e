Imports System.Reflection

''' <summary>
''' Wrapper class to coordinate single instance applications
''' </summary>
''' <remarks>
''' Use System.Threading.Mutex to ensure that only 1 instance of the application is running on a client PC
''' </remarks>
Public Class SingletonApplication
    Implements IDisposable

#Region " Member Variables "
    'Win32 constants for manipulating windows
    Private Const SW_RESTORE = 9
#End Region

#Region " Win32 API Methods "
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Function ShowWindowAsync Lib "user32.dll" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Boolean
    Private Declare Function IsIconic Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
#End Region

#Region " Members "
    Private m_processSyncMutex As System.Threading.Mutex
    Private m_owned As Boolean = False
#End Region

#Region " Constructors "
    Public Sub New()
        ' The mutex is requested as initially owned. m_owned comes back True only when this call
        ' created it, so a second copy of the same program gets False while the first copy keeps
        ' ownership.
        MyBase.New()

        'Determine if the current process is the owner of the mutex
        m_processSyncMutex = New System.Threading.Mutex(True, SingletonApplication.GetApplicationIdentifier, m_owned)
    End Sub
#End Region

#Region " Public Interface "
    ''' <summary>
    ''' Indicates if the current process is the singular instance of the application
    ''' </summary>
    Public ReadOnly Property IsSingleInstance() As Boolean
        Get
            Return m_owned
        End Get
    End Property

    ''' <summary>
    ''' Raises a single instance process to the foreground, if one exists
    ''' </summary>
    ''' <remarks>
    ''' Search the list of running processes for the process name of the current assembly
    '''     and make sure the instance that owns the mutex has the current process is the process to activate to the foreground, not 
    '''     the current process.
    ''' </remarks>
    Public Sub RaiseOtherProcess()

        Dim current = Process.GetCurrentProcess
        ' Other copies are found by the entry assembly's name, the same name that goes into the
        ' mutex identifier.
        Dim processList() As Process = Process.GetProcessesByName(Assembly.GetEntryAssembly.GetName.Name)
        For Each processItem In processList
            ' Only the first process with that name other than this one is raised, then the method
            ' returns.
            If current.Id <> processItem.Id Then
                'Get the Windows handle for the process to activate
                Dim hWnd As IntPtr = processItem.MainWindowHandle
                'If iconic, restore the process
                If IsIconic(hWnd) Then
                    ' A minimized window is restored first so it is shown when brought forward.
                    ShowWindowAsync(hWnd, SW_RESTORE)
                End If

                'Bring the process to the foreground
                SetForegroundWindow(hWnd)

                'Return since process switch is complete
                Exit Sub
            End If
        Next
    End Sub

    Public Shared Function GetApplicationIdentifier() As String
        ' The fixed prefix plus the entry assembly name gives each program its own mutex name.
        ' Programs with the same assembly name share one.
        Return String.Format("75fba97d-cc4c-4e9c-814d-b9e264c794bc, {0}", Assembly.GetEntryAssembly.GetName.Name)
    End Function
#End Region

#Region " IDisposable Implementation "
    ''' <summary>
    ''' Mutex ownership belongs to the thread that acquired it, so Dispose must run on the thread
    ''' that created this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Release()
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Release()
        ' Only the owning copy releases; ReleaseMutex throws when the caller does not own the
        ' mutex.
        If m_owned Then
            m_processSyncMutex.ReleaseMutex()
            ' Cleared so a second Dispose does not release again.
            m_owned = False
        End If
        m_processSyncMutex.Close()
    End Sub
#End Region

End Class
