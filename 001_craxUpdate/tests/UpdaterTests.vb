' Runs under MONO_IOMAP=all and a display, as the README's test command sets them.
Public Class UpdaterTests
    ' The upgrade package is moved to getPath & getName & ".rar": beside the install folder.
    <Fact> Public Sub PathRulesCutAtTheLastSlashOfEitherKind()
        Assert.Equal("C:\Games/", main.getPath("C:\Games/Craxtion"))
        Assert.Equal("Craxtion", main.getName("C:\Games/Craxtion"))
        Assert.Equal("/opt\", main.getPath("/opt\Craxtion"))
        Assert.Equal("", main.getPath("Craxtion"))
        Assert.Equal("Craxtion", main.getName("Craxtion"))
    End Sub

    <Fact> Public Sub MissingRegistryValueReadsAsEmpty()
        Assert.Equal("", main.getRegKey("noSuchValue"))
    End Sub

    <Fact> Public Sub VersionAndUpgradeComeThroughTheServer()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim upgrade As String = Directory.CreateDirectory(Path.Combine(folder, "Upgrade")).FullName
        File.WriteAllText(Path.Combine(folder, "avail.bin"), "4.1")
        Dim package(70000) As Byte
        Call New Random(7).NextBytes(package)
        File.WriteAllBytes(Path.Combine(folder, "craxupg41.rar"), package)
        Dim server As New ProxyServer(folder, 0)
        Call New Threading.Thread(AddressOf server.Run) With {.IsBackground = True}.Start()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", server.Port)

        Assert.Equal("4.1", main.getAvailVer())
        Using frm As New frmMain()
            Dim download As Reflection.MethodInfo = GetType(frmMain).GetMethod("downloadUpgrade", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.Equal(True, download.Invoke(frm, New Object() {upgrade, "craxupg41.rar"}))
            ' A package that can't be written is a failed download, and is not unpacked.
            Assert.Equal(False, download.Invoke(frm, New Object() {Path.Combine(folder, "missing"), "craxupg41.rar"}))
        End Using
        Assert.Equal(package, File.ReadAllBytes(Path.Combine(upgrade, "craxupg41.rar")))

        ' With nothing listening where the proxy points, Main shows "not connected" and N/A.
        Dim closed As New Sockets.TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", CType(closed.LocalEndpoint, IPEndPoint).Port)
        closed.Stop()
        Assert.ThrowsAny(Of WebException)(Function() main.getAvailVer())
    End Sub
End Class
