' Stand-in for decomp.exe, the archive tool that craxUpdate expects in the install folder and
' runs as: decomp.exe x -y "<archive>". It hands on to bsdtar (Debian's libarchive-tools), which
' reads RAR as well as zip and tar, and extracts with full paths into the current folder,
' overwriting what is there.
Module decomp
    Function Main(ByVal args() As String) As Integer
        If args.Length <> 3 OrElse args(0) <> "x" OrElse args(1) <> "-y" Then
            Console.Error.WriteLine("usage: decomp x -y <archive>")
            Return 2
        End If
        Dim bsdtar As Process = Process.Start(New ProcessStartInfo("bsdtar", "-xf """ & args(2) & """") With {.UseShellExecute = False})
        bsdtar.WaitForExit()
        Return bsdtar.ExitCode
    End Function
End Module
