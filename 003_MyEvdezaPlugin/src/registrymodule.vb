Imports Microsoft.Win32

Module registrymodule

    ''' <summary>
    ''' Writes valueName = value under an open registry key. Callers pass
    ''' Registry.CurrentUser.OpenSubKey(path, True), which is Nothing when the key is missing; then
    ''' nothing is written. A Nothing value is written as "".
    ''' </summary>
    Public Sub create_regkey(ByVal key As RegistryKey, ByVal valueName As String, ByVal value As String)
        If key Is Nothing Then
            Exit Sub
        End If
        If value Is Nothing Then
            value = ""
        End If
        key.SetValue(valueName, value)
    End Sub

    ''' <summary>
    ''' Reads a value under HKEY_CURRENT_USER\subKeyPath as a string. A missing key or value (or a
    ''' Nothing path or name) reads as "".
    ''' </summary>
    Public Function get_regkey(ByVal subKeyPath As String, ByVal valueName As String) As String
        If subKeyPath Is Nothing OrElse valueName Is Nothing Then
            Return ""
        End If
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(subKeyPath)
            If key Is Nothing Then
                Return ""
            End If
            Dim value As Object = key.GetValue(valueName)
            If value Is Nothing Then
                Return ""
            End If
            Return value.ToString()
        End Using
    End Function

End Module
