Imports System.IO
Imports System.IO.Compression
Imports System.Net.NetworkInformation
Imports Xunit

' Runs the built UpYES.exe under Mono and Xvfb from its folder inside a new install folder.
' One class, so that the tests, which share /yestmp and the port, never run at the same time.
Public Class UpYESTests
    ''' <summary>
    ''' The Server stub listens on this port, and every process from Start sends HTTP through it as
    ''' a proxy; the update test waits until a listener is open on it.
    ''' </summary>
    Const Port = 18931
    ''' <summary>
    ''' Four levels up from the test output folder is the folder holding src and stubs.
    ''' </summary>
    Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    ReadOnly Work As String = Directory.CreateTempSubdirectory().FullName
    ''' <summary>
    ''' Inst is Work/YES, and its UpYES subfolder starts empty so that RunUpYES can fill it.
    ''' </summary>
    ReadOnly Inst As String = Directory.CreateDirectory(Work & "/YES/UpYES").Parent.FullName

    Function Start(exe As String, ParamArray args() As String) As Process
        ' Every started process runs in Work, which is why the log from YESv4 is looked for there.
        Dim p As New ProcessStartInfo(exe) With {.WorkingDirectory = Work}
        For Each a In args : p.ArgumentList.Add(a) : Next
        p.Environment("MONO_IOMAP") = "all"
        ' HTTP clients that honour http_proxy reach the Server stub whatever host they name, and
        ' the request path then picks a file under Work/server.
        p.Environment("http_proxy") = "http://127.0.0.1:" & Port
        Return Process.Start(p)
    End Function

    Function RunUpYES() As Process
        For Each f In Directory.GetFiles(Root & "/src/bin/Debug/net48")
            ' File.Copy does not overwrite, so this can run only once per test instance.
            File.Copy(f, Inst & "/UpYES/" & Path.GetFileName(f))
        Next
        ' The -a option makes xvfb-run pick a free display, so UpYES gets a virtual screen.
        Return Start("xvfb-run", "-a", "mono", Inst & "/UpYES/UpYES.exe")
    End Function

    ''' <summary>
    ''' Polls every 100 ms and fails the test once 60 seconds pass without done returning True.
    ''' </summary>
    Shared Sub WaitFor(done As Func(Of Boolean))
        Dim clock = Stopwatch.StartNew()
        While Not done()
            Assert.True(clock.Elapsed.TotalSeconds < 60, "timed out")
            Threading.Thread.Sleep(100)
        End While
    End Sub

    <Fact>
    Sub NoUpdateLeavesNoupdateLoadAndExits()
        Dim upyes = RunUpYES()
        Assert.True(upyes.WaitForExit(60000))
        Assert.Equal(0, upyes.ExitCode)
        ' The entries are sorted because GetFileSystemEntries gives no fixed order, and UpYES must
        ' leave only NoupdateLoad beside its own folder.
        Assert.Equal({"NoupdateLoad", "UpYES"}, Directory.GetFileSystemEntries(Inst).Select(AddressOf Path.GetFileName).Order())
    End Sub

    <Fact>
    Sub UpdateWaitsForYESThenUnpacksAndStartsIt()
        Directory.CreateDirectory(Work & "/server/update")
        Dim zip As New MemoryStream
        ' leaveOpen is True so that zip can still be read after disposing the archive writes its
        ' central directory.
        Using z As New ZipArchive(zip, ZipArchiveMode.Create, True)
            Using w As New StreamWriter(z.CreateEntry("data.txt").Open()) : w.Write("new") : End Using
            z.CreateEntryFromFile(Root & "/stubs/YESv4/bin/Debug/net48/YESv4.exe", "YESv4.exe")
        End Using
        Dim stub = File.ReadAllBytes(Root & "/stubs/Release/bin/Debug/net48/Release.exe")
        ' The zip is appended to the Release stub, which finds it by reading back from the end
        ' record.
        File.WriteAllBytes(Work & "/server/update/Release.exe", stub.Concat(zip.ToArray()).ToArray())
        File.WriteAllText(Inst & "/data.txt", "old")
        ' A copy of sleep named YESv4 stands in for a running YES for 60 seconds.
        File.Copy("/bin/sleep", Work & "/YESv4")
        Dim yes = Start(Work & "/YESv4", "60")
        Dim server = Start("mono", Root & "/stubs/Server/bin/Debug/net48/Server.exe", Work & "/server", Port.ToString())
        Try
            WaitFor(Function() IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Any(Function(l) l.Port = Port))
            Dim upyes = RunUpYES()
            WaitFor(Function() File.Exists(Inst & "/updateLoad"))
            ' These 2 seconds show that nothing is unpacked while YES still runs.
            Threading.Thread.Sleep(2000)
            Assert.Equal("old", File.ReadAllText(Inst & "/data.txt"))
            Assert.False(Directory.Exists("/yestmp"))
            ' Once YES has ended, UpYES may go on to unpack and start the new version.
            yes.Kill()
            Assert.True(upyes.WaitForExit(60000))
            Assert.Equal(0, upyes.ExitCode)
            Assert.Equal("new", File.ReadAllText(Inst & "/data.txt"))
            Assert.True(File.Exists(Inst & "/YESv4.exe"))
            WaitFor(Function() File.Exists(Work & "/YESv4.log"))
            Assert.False(File.Exists(Inst & "/Release.exe"))
            Assert.False(Directory.Exists("/yestmp"))
        Finally
            ' Both processes are killed even when an assert fails, so the port is not left held.
            server.Kill()
            yes.Kill()
        End Try
    End Sub
End Class
