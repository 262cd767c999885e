Imports System.Runtime.InteropServices
Friend Module WindowsAPI
    ' Window Style Constants
    Public Const WS_MAXIMIZEBOX As Integer = &H10000
    ' TextBox Style Constants
    Public Const ES_PASSWORD As Integer = &H20
    ''' <summary>
    ''' ES_ values are edit-control style bits that are OR-ed into the window style.
    ''' </summary>
    Public Const ES_AUTOHSCROLL As Integer = &H80

    ' Paint message
    Public Const WM_ERASEBKGND As Integer = &H14
    Public Const WM_PAINT As Integer = &HF
    Public Const WM_NC_PAINT As Integer = &H85
    Public Const WM_PRINTCLIENT As Integer = &H318

    ' TreeView fields & methods
    Public Const TV_FIRST As Integer = &H1100
    ''' <summary>
    ''' TV_FIRST is 0x1100, so GETNEXTITEM is 0x110A and SELECTITEM is 0x110B.
    ''' </summary>
    Public Const TVM_SELECTITEM As Integer = (TV_FIRST + 11)
    Public Const TVM_GETNEXTITEM As Integer = (TV_FIRST + 10)
    ''' <summary>
    ''' 4364 is TV_FIRST + 12 and 4372 is TV_FIRST + 20.
    ''' </summary>
    Public Const TVM_GETITEM As Integer = 4364
    Public Const TVM_ENSUREVISIBLE As Integer = 4372

    ''' <summary>
    ''' These are the wParam flags for TVM_GETNEXTITEM and TVM_SELECTITEM.
    ''' </summary>
    Public Const TVGN_ROOT As Integer = &H0
    Public Const TVGN_NEXT As Integer = &H1
    Public Const TVGN_CHILD As Integer = &H4
    Public Const TVGN_FIRSTVISIBLE As Integer = &H5
    Public Const TVGN_NEXTVISIBLE As Integer = &H6
    Public Const TVGN_CARET As Integer = &H9

    Public Const WM_CHAR As Integer = &H102
    '  /**
    '  * Send window messages
    '  *
    '  * @param hWnd - Handle to the window whose window procedure is to receive the message.
    '  * @param Msg - Specifies the message to be sent.
    '  * @param wParam - Specifies additional message-specific information.
    '  * @param lParam - Specifies additional message-specific information.
    '  */
    <DllImport("user32", EntryPoint:="SendMessageA", _
        ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SendMessage(ByVal hwnd As HandleRef, ByVal wMsg As Integer, _
            ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function ' SendMessage()

    ''' <summary>
    ''' Returns a DC for the whole window, including the non-client area. Each DC obtained must be
    ''' released with ReleaseDC, passing the same hwnd.
    ''' </summary>
    <DllImport("User32", EntryPoint:="GetWindowDC", _
        ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetWindowDC(ByVal hwnd As IntPtr) As IntPtr
    End Function ' GetWindowDC()

    <DllImport("user32", EntryPoint:="ReleaseDC", _
        ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ReleaseDC(ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    End Function ' ReleaseDC()

    ''' <summary>
    ''' Returns IntPtr.Zero when no window matches. Either argument may be Nothing to match any
    ''' value. The default CharSet binds the ANSI entry point.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Public Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Returns IntPtr.Zero when the dialog has no control with that ID.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=False)> _
    Public Function GetDlgItem(ByVal hDlg As IntPtr, ByVal nIDDlgItem As Int32) As IntPtr
    End Function

End Module  ' WindowsAPI module 
