' Wraps the .NET Registry API so callers pick a hive by enum value and pass a subkey path. Each
' public method maps the enum to a root key through GetRegKey, opens or creates the subkey, does
' one read, write or delete, and then closes the key it holds in a Finally block. No key is kept
' between calls. CreateValue and DeleteValue need the subkey to exist already, so CreateKey must
' come first when writing to a new path. Registry errors are rethrown to the caller, while an
' unmapped hive or a missing subkey gives False or Nothing.
Imports Microsoft.Win32


Public Class CRegistry

    ''' <summary>
    ''' Hive values without a Case, such as HKEY_DYNDATA, leave the result Nothing, and every caller
    ''' treats that as a failed lookup.
    ''' </summary>
    Private Function GetRegKey(_lnRoot As ERegistryPossibleRoots) As RegistryKey ' Usado para ver a qu clave apunta el switch. Regresa un registry key
        Dim loRetKey As RegistryKey = Nothing
        Try
            Select Case _lnRoot
                Case ERegistryPossibleRoots.HKEY_CLASSES_ROOT : loRetKey = Registry.ClassesRoot
                Case ERegistryPossibleRoots.HKEY_CURRENT_CONFIG : loRetKey = Registry.CurrentConfig
                Case ERegistryPossibleRoots.HKEY_CURRENT_USER : loRetKey = Registry.CurrentUser
                Case ERegistryPossibleRoots.HKEY_LOCAL_MACHINE : loRetKey = Registry.LocalMachine
                Case ERegistryPossibleRoots.HKEY_PERFORMANCE_DATA : loRetKey = Registry.PerformanceData
                Case ERegistryPossibleRoots.HKEY_USERS : loRetKey = Registry.Users
            End Select
        Catch ex As Exception
            Throw ex
        End Try
        Return loRetKey
    End Function

    Public Function DoesKeyExist(_lnRootKey As ERegistryPossibleRoots, _sKey As String) As Boolean ' Comprueba si existe la clave
        Dim loKey As RegistryKey = Nothing
        Dim lrRet As Boolean = False
        Try
            loKey = GetRegKey(_lnRootKey)
            ' Opened read-only, since only presence is checked. Nothing means the root is unmapped
            ' or the subkey is absent.
            If loKey IsNot Nothing Then loKey = loKey.OpenSubKey(_sKey, False)
            If loKey Is Nothing Then ' Si es vacio el registry key no existe
                lrRet = False
            Else
                lrRet = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not loKey Is Nothing Then
                loKey.Close()
                loKey = Nothing
            End If
        End Try
        Return lrRet
    End Function

    Public Function CreateKey(_lnRootkey As ERegistryPossibleRoots, _sKey As String) As Boolean ' Crear clave
        Dim loKey As RegistryKey = Nothing
        Dim lrRet As Boolean = False
        Try
            loKey = GetRegKey(_lnRootkey)
            ' CreateSubKey opens the key for writing if it exists and creates any missing part of
            ' the path otherwise, so True comes back for both a new and an existing key.
            If loKey IsNot Nothing Then loKey = loKey.CreateSubKey(_sKey)
            If loKey Is Nothing Then
                lrRet = False
            Else
                lrRet = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not loKey Is Nothing Then
                loKey.Close()
                loKey = Nothing
            End If
        End Try
        Return lrRet
    End Function

    Public Function DeleteKey(_lnRootkey As ERegistryPossibleRoots, _sKey As String, _bRecursive As Boolean) As Boolean ' Borrar claves
        Dim loRegKey As RegistryKey = Nothing
        Dim lrRet As Boolean = False
        Try
            loRegKey = GetRegKey(_lnRootkey)
            ' An unmapped hive returns False here; the Finally block still runs but has nothing to
            ' close.
            If loRegKey Is Nothing Then Return lrRet
            ' Without recursion, deleting a subkey that has its own subkeys raises an exception,
            ' which is rethrown rather than turned into False.
            If _bRecursive Then ' If for Recursive
                loRegKey.DeleteSubKeyTree(_sKey)
            Else ' If NOT for Recursive
                loRegKey.DeleteSubKey(_sKey)
            End If
            lrRet = True
        Catch ex As Exception
            Throw ex
        Finally
            If Not loRegKey Is Nothing Then
                loRegKey.Close()
                loRegKey = Nothing
            End If
        End Try
        Return lrRet
    End Function

    Public Function QueryValue(Rootkey As ERegistryPossibleRoots, KeyName As String, ValueName As String, DefaultValue As Object) As Object
        Dim CurrentKey As RegistryKey = Nothing
        Dim CurrentValue As Object = Nothing
        Try
            CurrentKey = GetRegKey(Rootkey)
            If CurrentKey IsNot Nothing Then
                CurrentKey = CurrentKey.OpenSubKey(KeyName) ' Abrir una subclave
                If CurrentKey IsNot Nothing Then
                    ' Nothing comes back when the hive is unmapped or KeyName is absent, and
                    ' DefaultValue only when the key exists but ValueName does not. Example:
                    ' QueryValue(HKEY_CURRENT_USER, "Software\X", "Size", 0) returns 0 when
                    ' Software\X exists without a Size value, and returns Nothing when Software\X
                    ' is missing.
                    CurrentValue = CurrentKey.GetValue(ValueName, DefaultValue)
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If CurrentKey IsNot Nothing Then
                CurrentKey.Close()
                CurrentKey = Nothing
            End If
        End Try
        Return CurrentValue
    End Function

    Public Function CreateValue(Rootkey As ERegistryPossibleRoots, KeyName As String, ValueName As String, Value As Object, Optional ValueType As RegistryValueKind = RegistryValueKind.String) As Boolean
        Dim CurrentKey As RegistryKey = Nothing
        Dim bReturn As Boolean = False

        Try
            CurrentKey = GetRegKey(Rootkey)
            If CurrentKey IsNot Nothing Then
                ' The key is opened for writing but not created, so a missing KeyName makes the
                ' method return False.
                CurrentKey = CurrentKey.OpenSubKey(KeyName, True)
                If CurrentKey IsNot Nothing Then

                    CurrentKey.SetValue(ValueName, Value, ValueType)
                    ' Flush writes the change to the stored registry now instead of waiting for
                    ' Close.
                    CurrentKey.Flush()
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If CurrentKey IsNot Nothing Then
                CurrentKey.Close()
                CurrentKey = Nothing
            End If
        End Try
        Return bReturn
    End Function

    Public Function DeleteValue(_lnRootkey As ERegistryPossibleRoots, _sKey As String, _sValName As String) As Boolean
        Dim loKey As RegistryKey = Nothing
        Dim lrRet As Boolean = False
        Try
            loKey = GetRegKey(_lnRootkey)
            If loKey IsNot Nothing Then loKey = loKey.OpenSubKey(_sKey, True)
            If loKey IsNot Nothing Then
                ' RegistryKey.DeleteValue raises an exception when the value is absent, so False
                ' means only that the key is missing. A missing value reaches the caller as an
                ' exception.
                loKey.DeleteValue(_sValName)
                loKey.Flush()
                lrRet = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If loKey IsNot Nothing Then
                loKey.Close()
                loKey = Nothing
            End If
        End Try
        Return lrRet
    End Function

    ''' <summary>
    ''' GetRegKey matches these members by name, not by numeric value, so reordering them changes no
    ''' lookup.
    ''' </summary>
    Public Enum ERegistryPossibleRoots
        HKEY_CLASSES_ROOT
        HKEY_CURRENT_CONFIG
        HKEY_CURRENT_USER
        HKEY_DYNDATA
        HKEY_LOCAL_MACHINE
        HKEY_PERFORMANCE_DATA
        HKEY_USERS
    End Enum

End Class
