' Stand-in for the Windows registry's RegistryKey, compiled into the programs off Windows only.
' Mono has no OpenRemoteBaseKey: this one opens this machine's hive in Mono's own registry,
' and every other member hands on to Mono's key.
Namespace Global.Microsoft.Win32

    Friend NotInheritable Class RegistryKey

        Private ReadOnly key As Object

        Private Sub New(key As Object)
            Me.key = key
        End Sub

        Private Shared Function Wrap(key As Object) As RegistryKey
            If key Is Nothing Then Return Nothing
            Return New RegistryKey(key)
        End Function

        Public Shared Function OpenRemoteBaseKey(hKey As RegistryHive, machineName As String) As RegistryKey
            If hKey = RegistryHive.ClassesRoot Then Return New RegistryKey(Registry.ClassesRoot)
            Return New RegistryKey(Registry.LocalMachine)
        End Function

        Public Function OpenSubKey(name As String, writable As Boolean) As RegistryKey
            Return Wrap(key.OpenSubKey(name, writable))
        End Function

        Public Function CreateSubKey(subkey As String) As RegistryKey
            Return Wrap(key.CreateSubKey(subkey))
        End Function

        Public Function GetValue(name As String, Optional defaultValue As Object = Nothing) As Object
            Return key.GetValue(name, defaultValue)
        End Function

        Public Sub SetValue(name As String, value As Object)
            key.SetValue(name, value)
        End Sub

        Public Sub DeleteValue(name As String)
            key.DeleteValue(name)
        End Sub

        Public Sub DeleteSubKey(subkey As String)
            key.DeleteSubKey(subkey)
        End Sub

        Public Function GetSubKeyNames() As String()
            Return key.GetSubKeyNames()
        End Function

        Public Sub Close()
            key.Close()
        End Sub

    End Class

End Namespace
