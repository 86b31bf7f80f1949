Imports System.IO
Public Class Form1
    ''' <summary>
    ''' Waits st seconds (default 1) in a busy loop that keeps calling DoEvents, so the form keeps
    ''' handling window messages while it waits.
    ''' </summary>
    Sub Sleepy(Optional ByVal st As Single = 1)
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        While watch.Elapsed.TotalSeconds <= st
            Application.DoEvents()
        End While
    End Sub

    Private Sub Form1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim f As Integer

        Dim writer As IO.BinaryWriter
        Dim data() As Byte = {0}
        Dim path2, path As String

        Dim ex3 As Exception

        Dim e2() As Diagnostics.Process
        Dim st As String
        Dim ex As Exception

        Dim fl() As String

        Dim i3 As Integer

        ' path is the parent of the executable's folder, with a trailing backslash. The download,
        ' the marker files and the moved files all go there.
        path = Directory.GetParent(My.Application.Info.DirectoryPath).ToString + "\"

        Try
            ' If the download fails, a "NoupdateLoad" marker is written and the application ends.
            ' If it succeeds, an "updateLoad" marker is written after Release.exe is saved.
            data = WebClient1.DownloadData("http://updates.example/update/Release.exe")
            WebClient1.CancelAsync()
        Catch ex
            File.Create(path + "NoupdateLoad").Close()
            WebClient1.CancelAsync()
            End
            Exit Sub
        End Try
        writer = New BinaryWriter(File.Create(path + "Release.exe"))
        writer.Write(data)
        writer.Close()


        File.Create(path + "updateLoad").Close()


        ' Polls until no YESv4 process remains, so its files can be replaced.
        e2 = Diagnostics.Process.GetProcessesByName("YESv4")
        While e2.Length <> 0
            Application.DoEvents()
            e2 = Diagnostics.Process.GetProcessesByName("YESv4")
        End While

        path2 = Directory.GetDirectoryRoot(My.Application.Info.DirectoryPath)

        Directory.CreateDirectory(path2 + "yestmp\")


        st = path + "Release.exe"
        ' Release.exe gets "-d" joined directly to the temp folder path.
        Process.Start(st, "-d" + path2 + "yestmp")


deleteRelease:
        Try
            ' Retries every 4 seconds until the delete succeeds, for example while Release.exe
            ' still holds its file.
            Sleepy(4)
            File.Delete(path + "Release.exe")
        Catch ex3
            GoTo deleteRelease
        End Try

        ' f is the length of the temp folder prefix, so "C:\yestmp\a.dll" becomes "a.dll" and
        ' replaces that name under path.
        f = (path2 + "yestmp\").Length
        fl = Directory.GetFiles(path2 + "yestmp\")
        For i3 = 0 To fl.Length - 1

            st = fl(i3).Remove(0, f)
            File.Delete(path + st)
            File.Move(fl(i3), path + st)
        Next

        Directory.Delete(path2 + "yestmp\")


        ' Starts the updated program, then this updater ends.
        Process.Start(path + "YESv4.exe")


        Application.ExitThread()
        End
    End Sub

    Private Sub Process1_Exited(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


End Class
