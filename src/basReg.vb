Module basReg
    'FILE: basReg.bas

    Friend Enum HKey
        CURRENT_USER
        LOCAL_MACHINE
    End Enum

    Private Function REG_Root(ByVal hkey As HKey) As Microsoft.Win32.RegistryKey
        If hkey = HKey.LOCAL_MACHINE Then Return Microsoft.Win32.Registry.LocalMachine
        Return Microsoft.Win32.Registry.CurrentUser
    End Function

    Friend Function REG_GetString(ByVal hkey As HKey, ByVal path As String, ByVal name As String, ByVal defaultValue As String) As String
        Using key As Microsoft.Win32.RegistryKey = REG_Root(hkey).OpenSubKey(path)
            If key Is Nothing Then Return defaultValue
            Return key.GetValue(name, defaultValue)
        End Using
    End Function

    ' A refused write is not an error here: the callers read the value back to see whether it
    ' was stored.
    Friend Sub REG_SetString(ByVal hkey As HKey, ByVal path As String, ByVal name As String, ByVal value As String)
        Try
            Using key As Microsoft.Win32.RegistryKey = REG_Root(hkey).CreateSubKey(path)
                key.SetValue(name, value)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub REG_DeleteValue(ByVal hkey As HKey, ByVal path As String, ByVal name As String)
        Try
            Using key As Microsoft.Win32.RegistryKey = REG_Root(hkey).OpenSubKey(path, True)
                If key IsNot Nothing Then key.DeleteValue(name, False)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ' Every value of the key as name -> string; an empty table when the key is missing.
    Friend Function REG_GetHashTable(ByVal hkey As HKey, ByVal path As String) As Hashtable
        Dim table As New Hashtable
        Using key As Microsoft.Win32.RegistryKey = REG_Root(hkey).OpenSubKey(path)
            If key IsNot Nothing Then
                For Each name As String In key.GetValueNames
                    table(name) = CStr(key.GetValue(name))
                Next
            End If
        End Using
        Return table
    End Function

End Module
