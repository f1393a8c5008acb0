' Adds or removes a shell verb named "plat" under the classes root key txtfile\shell, which gives
' text files an "Analyze with PLAT" entry that launches PLAT.EXE with the chosen file. Main picks
' the action from the command-line text. The add routine reuses one RegistryKey variable as it
' steps down from shell to plat to command.
Option Strict On
Imports Microsoft.Win32

Module Module1
    ''' <summary>
    ''' The trailing backslash lets PLAT.EXE be appended directly, giving the command
    ''' "...\Pool Log Analyzer Tool\PLAT.EXE" "%1", both parts quoted so that paths with spaces stay whole.
    ''' </summary>
    Dim InstallLocation As String = System.Environment.GetEnvironmentVariable("programfiles") & "\Pool Log Analyzer Tool\"

    Sub Main()
        
        ' Command() holds the whole argument text and is compared exactly, so only "Add" or
        ' "Delete" act; "add" or any other text does nothing.
        Select Case Command()
            Case ""
                Exit Sub
            Case "Add"
                makefileassociation()
            Case "Delete"
                deletefileassociation()
        End Select

    End Sub

    Private Sub deletefileassociation()

        Try
            Dim r As RegistryKey

            r = RegistryKey.OpenRemoteBaseKey(RegistryHive.ClassesRoot, System.Environment.MachineName)

            r = r.OpenSubKey("txtfile\shell", True)
            ' The child command key is deleted first because DeleteSubKey refuses a key that still
            ' has subkeys; any failure, such as absent keys, ends in the empty Catch.
            r.DeleteSubKey("plat\command")
            r.DeleteSubKey("plat")
            r.Close()


        Catch ex As Exception

        End Try


    End Sub

    Private Sub makefileassociation()

        Dim exists As Boolean

        Try
            Dim r As RegistryKey

            r = RegistryKey.OpenRemoteBaseKey(RegistryHive.ClassesRoot, System.Environment.MachineName)

            r = r.OpenSubKey("txtfile\shell", True)

            Dim str As String
            ' The name list is read once, so reassigning r inside the loop doesn't change what is
            ' iterated; after this block r points at plat in both cases.
            For Each str In r.GetSubKeyNames
                If str = "plat" Then
                    exists = True
                    r = r.OpenSubKey("plat", True)
                    If CStr(r.GetValue("")) <> "Analyze with PLAT" Then
                        r.SetValue("", "Analyze with PLAT")
                    End If
                End If
            Next

            If exists = False Then
                r.CreateSubKey("plat")
                r = r.OpenSubKey("plat", True)
                r.SetValue("", "Analyze with PLAT")
            End If

            exists = False

            ' The same check-then-create steps repeat one level down, and the command value is
            ' written only when it differs.
            For Each str In r.GetSubKeyNames
                If str = "command" Then
                    exists = True
                    r = r.OpenSubKey("command", True)
                    If CStr(r.GetValue("")) <> """" & InstallLocation & "PLAT.EXE"" ""%1""" Then
                        r.SetValue("", """" & InstallLocation & "PLAT.EXE"" ""%1""")
                    End If
                End If
            Next

            If exists = False Then
                r.CreateSubKey("command")
                r = r.OpenSubKey("command", True)
                r.SetValue("", """" & InstallLocation & "PLAT.EXE"" ""%1""")
                r.Close()
            End If

        Catch ex As Exception
        End Try

    End Sub



End Module
