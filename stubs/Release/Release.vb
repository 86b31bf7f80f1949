' Stand-in for Release.exe, the self-extracting archive: unpacks the zip appended
' to its own file into the folder named by its -d<folder> argument.
Imports System.IO
Imports System.IO.Compression

Module Release
    Sub Main(args As String())
        Dim b = File.ReadAllBytes(Reflection.Assembly.GetEntryAssembly().Location)
        ' The zip's end record (no comment) gives the size and offset of its directory.
        Dim e = b.Length - 22
        Dim start = e - BitConverter.ToInt32(b, e + 12) - BitConverter.ToInt32(b, e + 16)
        Using z As New ZipArchive(New MemoryStream(b, start, b.Length - start))
            z.ExtractToDirectory(args(0).Substring(2))
        End Using
    End Sub
End Module
