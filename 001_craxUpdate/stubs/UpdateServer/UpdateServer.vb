' Stand-in for the update server that craxUpdate reads (www.update-server.example and
' files.update-server.example, which can't be had here). It listens on 127.0.0.1 and answers as
' an HTTP proxy: every GET is answered with the file of the same name from the folder it is given,
' with Content-Length, or with 404 when the folder has no such file.
' Usage: UpdateServer <folder> [port, 8080 when left out]
Module UpdateServer
    Sub Main(ByVal args() As String)
        Dim server As New ProxyServer(args(0), If(args.Length > 1, CInt(args(1)), 8080))
        Console.WriteLine("Update server stand-in on 127.0.0.1:" & server.Port & ", serving " & args(0))
        server.Run()
    End Sub
End Module

Public Class ProxyServer
    Private ReadOnly folder As String
    Private ReadOnly listener As Net.Sockets.TcpListener

    Public Sub New(ByVal folder As String, ByVal port As Integer)
        Me.folder = folder
        listener = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, port)
        listener.Start()
    End Sub

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        End Get
    End Property

    ' Serves one connection at a time, for as long as the process lives.
    Public Sub Run()
        Do
            Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                Try
                    Serve(client.GetStream())
                Catch e As IOException
                    Console.Error.WriteLine(e.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Serve(ByVal stream As Stream)
        Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
        ' "GET http://host/path/name HTTP/1.1": the name is all after the last slash.
        Dim url As String = reader.ReadLine().Split(" "c)(1)
        Do Until reader.ReadLine() = ""
        Loop
        Dim file As String = Path.Combine(folder, url.Substring(url.LastIndexOf("/"c) + 1))
        Dim status As String = "404 Not Found"
        Dim body() As Byte = {}
        If IO.File.Exists(file) Then
            status = "200 OK"
            body = IO.File.ReadAllBytes(file)
        End If
        Console.WriteLine(status & ": " & url)
        Dim head() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf & _
            "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub
End Class
