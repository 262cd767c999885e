Imports Microsoft.Win32

Public Class AccessInterop

    ''' <summary>
    ''' Returns the ClassName for the Access.Application based on the current VersionNumber; and thereby implying the version of Access installed on the computer. 
    ''' </summary>
    ''' <returns>The ClassName for the version of Access.Application installed if Office and Access are installed. Nothing if the registry key doesn't exist.</returns>
    ''' <remarks>
    '''     The Access.Application.x is derived from the following registry key: HKEY_CLASSES_ROOT\Access.Application\CurVer
    ''' If the registry key value does not exist, the instance of Access or Microsoft Office is not properly installed.
    ''' </remarks>
    Public Shared Function GetAccessClassName() As String
        ' Any error opening the key is swallowed, so a missing key or a denied registry read both
        ' return Nothing.
        Dim regkeyAccessAppDefault As RegistryKey = Nothing 'Access.Application.12 for Office 2007
        Try
            regkeyAccessAppDefault = Registry.ClassesRoot.OpenSubKey("Access.Application\CurVer")
        Catch ex As Exception
            'no big deal.
        End Try
        If regkeyAccessAppDefault Is Nothing Then
            Return Nothing
        Else
            ' Reads the key's default value; if that value is absent the result is Nothing.
            Using regkeyAccessAppDefault
                Return CType(regkeyAccessAppDefault.GetValue(""), String)
            End Using
        End If
    End Function

    ''' <summary>
    ''' Returns the VersionNumber for the installed Access.Application based on the ClassName of the Access.Application
    ''' </summary>
    ''' <param name="ClassName">The name returned by GetAccessClassName</param>
    ''' <returns>A value of 12 for Office 2007, 11 for Office 2003, 10 for Office XP, 9 for Office 2000 and 8 for Office 97.  12 is also returned as a default if ClassName is Nothing. </returns>
    ''' <remarks>Access.Application.12 refers to Office 2007 - <para/>Access.Application.11 referes to Office 2003 - <para/>Access.Application.10 refers to Office XP<para/>Access.Application.9 referes to Office 2000<para/>Access.Application.8 refers to Office 1997</remarks>
    Public Shared Function GetAccessVersionNumber(ByVal ClassName As String) As String
        ' A Nothing class name falls back to "12".
        If ClassName Is Nothing Then Return "12"
        Dim sVer As String = ClassName
        ' Keeps the text after the last dot, e.g. "Access.Application.12" gives "12". A name
        ' without a dot is returned trimmed, and a trailing dot gives "".
        While sVer.IndexOf(".") > -1
            sVer = sVer.Substring(sVer.IndexOf(".") + 1)
        End While
        Return sVer.Trim()
    End Function

End Class
