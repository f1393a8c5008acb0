' Records the install folder in HKLM\SOFTWARE\PLAT on this machine, then launches PLAT.EXE from
' that folder.
Imports Microsoft.Win32
Imports System.Environment
Module Module1

    Sub Main()

        ' Any registry failure is swallowed inside, so the launch below still runs.
        set_new_regkeys()
        Process.Start(GetEnvironmentVariable("Programfiles") + "\Pool Log Analyzer Tool\PLAT.EXE")

    End Sub

    Private Sub set_new_regkeys()
        ' Passing this machine's own name opens the local LocalMachine hive.
        Dim myreg As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, MachineName)
        Try
            myreg = myreg.OpenSubKey("SOFTWARE\PLAT", True)
            ' OpenSubKey returns Nothing when the key is absent, so it is created and reopened
            ' writable.
            If myreg Is Nothing Then
                Try
                    myreg = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, MachineName)
                    myreg.CreateSubKey("SOFTWARE\PLAT")
                    myreg = myreg.OpenSubKey("SOFTWARE\PLAT", True)
                Catch ex As Exception
                End Try
            End If
            ' If creation failed, myreg is Nothing here; the outer Catch absorbs the resulting
            ' exception.
            myreg.SetValue("InstalledPath", GetEnvironmentVariable("Programfiles") + "\Pool Log Analyzer Tool\")
            myreg.Close()
        Catch ex As Exception

        End Try
    End Sub

End Module
