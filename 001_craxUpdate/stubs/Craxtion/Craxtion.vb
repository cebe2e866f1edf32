' Stand-in for Craxtion, the program that craxUpdate updates and starts again. Like the real one,
' each time it runs it records its own path (installLoc) and its version (currVer) under the
' registry key that craxUpdate reads. The version is the text of Craxtion.ver beside it, so that
' an upgrade package can change it. It says that it started, on the console and in started.log
' beside it.
Module Craxtion
    Sub Main()
        Dim exe As String = Reflection.Assembly.GetExecutingAssembly().Location
        Dim ver As String = File.ReadAllText(Path.ChangeExtension(exe, ".ver")).Trim()
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\TeamCraxtion\ISCraxtion40")
        key.SetValue("installLoc", exe)
        key.SetValue("currVer", ver)
        key.Close()
        Dim line As String = "Craxtion " & ver & " started from " & exe
        Console.WriteLine(line)
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(exe), "started.log"), line & vbLf)
    End Sub
End Module
