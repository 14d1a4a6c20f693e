' The update server's stand-in, run once in the test process on a free port and named as the proxy in the
' settings that Installation writes. Each test lays out the served folder anew with Window.
Public Module Served
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "wub-served-" & Guid.NewGuid().ToString("N"))
    Private sPort As String

    Public Sub Start()
        If sPort Is Nothing Then
            sPort = CStr(FreePort())
            Dim server As New Threading.Thread(Sub() UpdateServer.Main({Folder, sPort})) With {.IsBackground = True}
            server.Start()
            Dim dUntil = Now.AddSeconds(10)
            Do Until Listening() OrElse Now > dUntil
                Threading.Thread.Sleep(50)
            Loop
        End If
        Installation.ProxyPort = sPort
    End Sub

    Private Function Listening() As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", CInt(sPort))
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ' The window of an installation with data for 2010, behind the registration check, with the proxy set as
    ' its Load sets it; the server's list WebUpdate_B.mdb holds the rows given, and each file named is served.
    Public Function Window(ParamArray sRows() As String) As UpdateWindow
        Start()
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Dim sList = Path.Combine(Folder, "Xam2010", "1zb7OeAj", "TestDoc_B", "WebUpdate_B.mdb")
        Directory.CreateDirectory(Path.GetDirectoryName(sList))
        UpdateWindow.MakeDB(sList, "stubs/UpdateServer/WebUpdate_B.sql", sRows.Select(Function(r) "INSERT INTO WebUpdate VALUES (" & r & ")").ToArray())
        For Each row As DataRow In UpdateWindow.Query(sList, "SELECT Path, FileName FROM WebUpdate WHERE FileName <> '-'").Rows
            Dim sFile = Path.Combine(Folder, New Uri(CStr(row(0))).AbsolutePath.Trim("/"c), CStr(row(1)))
            Directory.CreateDirectory(Path.GetDirectoryName(sFile))
            If sFile.EndsWith(".exe") Then
                File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "MainProgram.exe"), sFile)
            Else
                File.WriteAllText(sFile, "served " & row(1))
            End If
        Next

        Dim win As New UpdateWindow(2010)
        GlobalProxySelection.Select = New WebProxy(New Uri("http://" & pb_sProxyURL & ":" & pb_sProxyPort))
        Return win
    End Function
End Module
