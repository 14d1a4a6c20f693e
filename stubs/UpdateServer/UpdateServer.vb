' Stand-in for the update web server: serves the files of a folder over HTTP on 127.0.0.1.
'   mono UpdateServer.exe FOLDER PORT
' The program reaches it as its proxy (useProxy, proxyURL 127.0.0.1, proxyPort PORT), so a request names the
' whole address (GET http://update.example/Xam2010/.../WebUpdate_B.mdb); the address's path names the file under
' FOLDER. A missing file answers 404.

Public Module UpdateServer
    Public Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(1)))
        listener.Start()
        Console.WriteLine("Serving " & args(0) & " on 127.0.0.1:" & args(1))
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Serve(client.GetStream(), args(0))
            End Using
        Loop
    End Sub

    Private Sub Serve(ByVal stream As NetworkStream, ByVal sFolder As String)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim sRequest() As String = (reader.ReadLine() & "").Split(" "c)
        Do While reader.ReadLine() <> ""    'the headers
        Loop
        If sRequest.Length < 2 Then Return

        Dim sPath As String = Uri.UnescapeDataString(New Uri(New Uri("http://localhost/"), sRequest(1)).AbsolutePath)
        Dim sFile As String = Path.Combine(sFolder, sPath.TrimStart("/"c))
        Dim body() As Byte = Encoding.ASCII.GetBytes("Not found")
        Dim sStatus As String = "404 Not Found"
        If File.Exists(sFile) Then
            body = File.ReadAllBytes(sFile)
            sStatus = "200 OK"
        End If
        Dim header() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & sStatus & vbCrLf & "Content-Length: " & body.Length & vbCrLf & _
            "Content-Type: application/octet-stream" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(header, 0, header.Length)
        stream.Write(body, 0, body.Length)
    End Sub
End Module
