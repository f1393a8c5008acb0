Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' All tests share one registry store and the share file, so none runs in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs a compiled tool as a child process and then reads the registry from this process;
''' the children inherit the environment variables set in the shared constructor, so both sides use
''' the same registry store.
''' </summary>
Public Class ProgramTests

    Private Shared ReadOnly Bin As String = AppContext.BaseDirectory
    Private Const ShareFile As String = "/fileserver.example/Tools/22687/update.dat"
    Private Shared ReadOnly Flags As String() = {"EnableErrorReporting", "EnableSQLReporting", "EnableUpdateCheck", "CorpnetAccess"}

    ''' <summary>
    ''' Deleting the store makes each test run start from an empty registry, and txtfile\shell is
    ''' created so the association tests find that parent key already present.
    ''' </summary>
    Shared Sub New()
        Dim store = Path.Combine(Bin, "registry")
        If Directory.Exists(store) Then Directory.Delete(store, True)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store)
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        Registry.ClassesRoot.CreateSubKey("txtfile\shell").Close()
    End Sub

    ' Runs a program under mono as a process of its own and returns what it printed.
    Private Shared Function Run(exe As String, Optional args As String = "", Optional envName As String = "programfiles", Optional envValue As String = "C:\Program Files") As String
        ' The program path is quoted so a base directory containing spaces stays one argument, and
        ' args are appended as given.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Bin, exe) & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' By default programfiles is C:\Program Files, and the StartPlat test overrides it with a
        ' real folder.
        info.EnvironmentVariables(envName) = envValue
        Using p = Process.Start(info)
            ' Reading all output before WaitForExit keeps the child from blocking on a full output
            ' pipe.
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Private Shared Function OpenPlat() As RegistryKey
        Return Registry.LocalMachine.OpenSubKey("SOFTWARE\PLAT", True)
    End Function

    <Fact>
    Public Sub CorpCheckSetsMissingFlagsAndForcesCorpnetAccessWhenShareFileExists()
        ' Passing False means no error if the key is absent, so all four flags start missing.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\PLAT", False)
        Directory.CreateDirectory(Path.GetDirectoryName(ShareFile))
        File.WriteAllText(ShareFile, "")
        Try
            Run("CorpCheck.exe")
            Using key = OpenPlat()
                For Each name In Flags
                    Assert.Equal(1, key.GetValue(name))
                Next
                ' Setting two flags back to 0 lets the second run show which values get rewritten:
                ' EnableUpdateCheck must stay 0, while CorpnetAccess must return to 1.
                key.SetValue("EnableUpdateCheck", 0)
                key.SetValue("CorpnetAccess", 0)
            End Using
            Run("CorpCheck.exe")
            Using key = OpenPlat()
                Assert.Equal(0, key.GetValue("EnableUpdateCheck"))
                Assert.Equal(1, key.GetValue("CorpnetAccess"))
            End Using
        Finally
            ' Removing the file in Finally means later tests see no share file, even if an
            ' assertion here fails.
            File.Delete(ShareFile)
        End Try
    End Sub

    <Fact>
    Public Sub CorpCheckDeletesOnlyTheFlagsWhenShareFileIsMissing()
        File.Delete(ShareFile)
        Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\PLAT")
            For Each name In Flags
                key.SetValue(name, 1)
            Next
            key.SetValue("InstalledPath", "kept")
        End Using
        Run("CorpCheck.exe")
        Using key = OpenPlat()
            ' Only InstalledPath may remain, so the tool removes the four values one by one rather
            ' than deleting the whole key.
            Assert.Equal({"InstalledPath"}, key.GetValueNames())
        End Using
    End Sub

    <Fact>
    Public Sub StartPlatWritesInstalledPathAndStartsPlat()
        ' Climbs four folders up from the test output to reach the PLAT program's build folder.
        Dim folder = Path.GetFullPath(Path.Combine(Bin, "../../../../stubs/PLAT/bin"))
        Dim output = Run("startplat.exe", "", "Programfiles", folder)
        Assert.Contains("PLAT stand-in started", output)
        Using key = OpenPlat()
            ' The expected path is the environment folder plus the tool folder name and a trailing
            ' backslash.
            Assert.Equal(folder & "\Pool Log Analyzer Tool\", key.GetValue("InstalledPath"))
        End Using
    End Sub

    <Fact>
    Public Sub AddWritesTheAssociationAndRewritesAChangedCommand()
        Registry.ClassesRoot.DeleteSubKeyTree("txtfile\shell\plat", False)
        Dim command = """C:\Program Files\Pool Log Analyzer Tool\PLAT.EXE"" ""%1"""
        Run("fileassociation.exe", "Add")
        Using plat = Registry.ClassesRoot.OpenSubKey("txtfile\shell\plat"), cmd = plat.OpenSubKey("command", True)
            Assert.Equal("Analyze with PLAT", plat.GetValue(""))
            Assert.Equal(command, cmd.GetValue(""))
            ' Changing the command here lets the second Add show that it rewrites a command that
            ' differs.
            cmd.SetValue("", "changed")
        End Using
        Run("fileassociation.exe", "Add")
        Using cmd = Registry.ClassesRoot.OpenSubKey("txtfile\shell\plat\command")
            Assert.Equal(command, cmd.GetValue(""))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheAssociationAndOtherArgumentsDoNothing()
        Registry.ClassesRoot.DeleteSubKeyTree("txtfile\shell\plat", False)
        ' Lowercase add must leave no key, so the argument is matched case-sensitively.
        Run("fileassociation.exe", "add")
        Assert.Null(Registry.ClassesRoot.OpenSubKey("txtfile\shell\plat"))
        Run("fileassociation.exe", "Add")
        Run("fileassociation.exe", "Delete")
        Assert.Null(Registry.ClassesRoot.OpenSubKey("txtfile\shell\plat"))
    End Sub

End Class
