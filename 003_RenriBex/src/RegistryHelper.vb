' Reads and writes string values under a registry key in a chosen hive, opening the base hive
' through GetRegKey in the view that matches the operating system's bitness. GetValue returns an
' empty string when the hive, key or value is missing, while SetValue creates the key when it is
' absent. Each call opens and disposes its own keys, so no state is kept between calls.
Imports Microsoft.Win32

<System.Runtime.Versioning.SupportedOSPlatform("windows10.0")>
Public Class RegistryHelper
    ''' <summary>
    ''' Get registry value
    ''' </summary>
    ''' <param name="Hive"></param>
    ''' <param name="Key"></param>
    ''' <param name="Item"></param>
    ''' <returns>Returns empty string when item doesn't exist, else item value</returns>
    ''' <remarks>Use microsoft.win32.registryhive</remarks>
    Public Function GetValue(Hive As RegistryHive, Key As String, Item As String) As String
        Using RegKey As RegistryKey = GetRegKey(Hive)
            If RegKey Is Nothing Then
                Return String.Empty
            End If

            Using SubKeyValue As RegistryKey = RegKey.OpenSubKey(Key)
                If SubKeyValue Is Nothing Then
                    Return String.Empty
                End If
                ' Non-string data such as a DWORD comes back through ToString, so a DWORD of 1
                ' returns "1"; an empty string result looks the same as a missing value.
                Dim Result As Object = SubKeyValue.GetValue(Item)
                If Result Is Nothing Then
                    Return String.Empty
                Else
                    Return Result.ToString
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Set registry value
    ''' </summary>
    ''' <param name="Hive"></param>
    ''' <param name="Key"></param>
    ''' <param name="Item"></param>
    ''' <param name="Value"></param>
    ''' <remarks>Use microsoft.win32.registryhive</remarks>
    Public Sub SetValue(Hive As RegistryHive, Key As String, Item As String, Value As String)
        Using RegKey As RegistryKey = GetRegKey(Hive)
            ' With writable set to True, CreateSubKey opens an existing key or creates the whole
            ' path, returning it writable; a String Value is stored as a string value.
            Using SubKey As RegistryKey = RegKey.CreateSubKey(Key, True)
                SubKey.SetValue(Item, Value)
            End Using
        End Using
    End Sub

    Private Function GetRegKey(Hive As RegistryHive) As RegistryKey

        ' The view follows OS bitness, not process bitness, so a 32-bit process on 64-bit Windows
        ' reaches the 64-bit view instead of the redirected WOW6432Node area; both branches apply
        ' this same rule.
        If Hive = RegistryHive.LocalMachine Then
            If Environment.Is64BitOperatingSystem Then
                Return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            Else
                Return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            End If
        Else
            If Environment.Is64BitOperatingSystem Then
                Return RegistryKey.OpenBaseKey(Hive, RegistryView.Registry64)
            Else
                Return RegistryKey.OpenBaseKey(Hive, RegistryView.Registry32)
            End If
        End If
    End Function

End Class
