' Stand-in for YESv4.exe, the YES program: notes each start in YESv4.log in its working folder.
Module YESv4
    Sub Main()
        IO.File.AppendAllText("YESv4.log", "started" & vbLf)
    End Sub
End Module
