' Each test runs the real launcher, and the Access stand-in that it starts, as child processes in
' a temp folder with a registry folder of its own, so the machine's own registry is never touched.
Public Class LauncherTests
    Implements IDisposable

    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly app As String = Path.Combine(root, "app")

    Public Sub New()
        Directory.CreateDirectory(app)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Starter2010.exe"), Path.Combine(app, "Starter2010.exe"))
        File.WriteAllText(Path.Combine(app, "Starter2010.mde"), "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(root, True)
    End Sub

    ' Copies MSAccess.exe into a folder of its own and registers that folder as Access N, as setup does.
    Private Function Install(ByVal folder As String, ByVal version As Integer, Optional ByVal node As String = "") As String
        Dim accessFolder As String = Path.Combine(root, folder)
        Directory.CreateDirectory(accessFolder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MSAccess.exe"), Path.Combine(accessFolder, "MSAccess.exe"))
        Run(Path.Combine(accessFolder, "MSAccess.exe"), "/install " & version & " " & node)
        Return accessFolder
    End Function

    ' Runs an exe under Mono with this test's registry; the stand-in that the launcher starts
    ' inherits its standard output, so what both print comes back.
    Private Function Run(ByVal exe As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & arguments)
        info.UseShellExecute = False
        ' Started in its own folder, as a double click starts it, where no MSAccess.exe lies.
        info.WorkingDirectory = app
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(root, "registry")
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using started As Process = Process.Start(info)
            Dim output As Threading.Tasks.Task(Of String) = started.StandardOutput.ReadToEndAsync()
            Assert.True(started.WaitForExit(60000), exe & " did not exit")
            Return output.Result.Trim()
        End Using
    End Function

    Private Function Launch() As String
        Return Run(Path.Combine(app, "Starter2010.exe"), "")
    End Function

    Private Function Opened(ByVal accessFolder As String) As String
        Return "Access in " & accessFolder & Path.DirectorySeparatorChar & " opened " & Path.Combine(app, "Starter2010.mde")
    End Function

    <Fact>
    Public Sub OpensTheDatabaseInTheRegisteredAccess()
        Dim access12 As String = Install("access12", 12)
        Assert.Equal(Opened(access12), Launch())
    End Sub

    <Fact>
    Public Sub ProbesAccess14Before11AndTheWow6432NodePathWins()
        Install("access11", 11)
        Install("access14", 14)
        Dim access14x86 As String = Install("access14x86", 14, "Wow6432Node")
        Assert.Equal(Opened(access14x86), Launch())
    End Sub

    <Fact>
    Public Sub TheLastMarkerFoundPicksTheVersion()
        File.WriteAllText(Path.Combine(app, "2002.ini"), "")
        File.WriteAllText(Path.Combine(app, "2010.ini"), "")
        Install("access10", 10)
        Dim access14 As String = Install("access14", 14)
        Assert.Equal(Opened(access14), Launch())
    End Sub

    <Fact>
    Public Sub SaysSoAndExitsWhenNoAccessIsInstalled()
        ' xdotool plays the user who clicks OK on the launcher's message box; timeout ends it if none comes.
        Using clicker As Process = Process.Start("timeout", "60 xdotool search --sync --onlyvisible --name ^OK$ mousemove --window %1 5 5 click 1")
            Assert.Equal("", Launch())
            Assert.True(clicker.WaitForExit(10000), "no message box was shown")
        End Using
    End Sub

End Class
