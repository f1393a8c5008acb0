''' <summary>
''' Adds or removes four settings under the local machine's SOFTWARE\PLAT registry key, depending on
''' whether a marker file on a network share exists, and creates the key when it is missing; all
''' exceptions are caught and ignored.
''' </summary>
Module Module1

    Sub Main()

        Try
            Dim Reg As Microsoft.Win32.RegistryKey

            ' The remote-registry API is aimed at this machine's own name, and the subkey is
            ' opened writable because later steps set and delete values.
            Reg = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, System.Environment.MachineName)
            Reg = Reg.OpenSubKey("SOFTWARE\PLAT", True)

            ' OpenSubKey returns Nothing for a missing key, so the key is created and then
            ' reopened for writing.
            If Reg Is Nothing Then
                Try
                    Reg = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, System.Environment.MachineName)
                    Reg.CreateSubKey("SOFTWARE\PLAT")
                    Reg = Reg.OpenSubKey("SOFTWARE\PLAT", True)
                Catch
                End Try
            End If

            If System.IO.File.Exists("\\fileserver.example\Tools\22687\update.dat") = True Then
                Try
                    ' A default of -1 marks an absent value, so an existing 0 is kept.
                    If Reg.GetValue("EnableErrorReporting", -1) = -1 Then
                        Reg.SetValue("EnableErrorReporting", 1)
                    End If

                    If Reg.GetValue("EnableSQLReporting", -1) = -1 Then
                        Reg.SetValue("EnableSQLReporting", 1)
                    End If

                    If Reg.GetValue("EnableUpdateCheck", -1) = -1 Then
                        Reg.SetValue("EnableUpdateCheck", 1)
                    End If

                    ' CorpnetAccess is forced to 1 whenever it differs, so an existing 0 becomes
                    ' 1.
                    If Reg.GetValue("CorpnetAccess", -1) <> 1 Then
                        Reg.SetValue("CorpnetAccess", 1)
                    End If
                Catch ex As Exception

                End Try
            Else
                ' Without the file, each of the four values that exists is deleted.
                If Reg.GetValue("EnableErrorReporting", -1) <> -1 Then
                    Reg.DeleteValue("EnableErrorReporting")
                End If

                If Reg.GetValue("EnableSQLReporting", -1) <> -1 Then
                    Reg.DeleteValue("EnableSQLReporting")
                End If

                If Reg.GetValue("EnableUpdateCheck", -1) <> -1 Then
                    Reg.DeleteValue("EnableUpdateCheck")
                End If

                If Reg.GetValue("CorpnetAccess", -1) <> -1 Then
                    Reg.DeleteValue("CorpnetAccess")
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

End Module
