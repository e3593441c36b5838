' Registry reading for PreUninstall.vb (written for this build: the first commit calls GetKeyValue
' but holds no declaration).

Module RegistryHelper

    ''' <summary>
    ''' Reads valueName under key in the hive whose handle value is hive (&amp;H80000002 is
    ''' HKEY_LOCAL_MACHINE). Gives "" when the key or the value is not there.
    ''' </summary>
    Function GetKeyValue(hive As Integer, key As String, valueName As String) As String
        Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(CType(hive, RegistryHive), RegistryView.Default)
            Using subKey As RegistryKey = baseKey.OpenSubKey(key)
                If subKey Is Nothing Then Return ""
                Dim value As Object = subKey.GetValue(valueName)
                If value Is Nothing Then Return ""
                Return value.ToString()
            End Using
        End Using
    End Function

End Module
