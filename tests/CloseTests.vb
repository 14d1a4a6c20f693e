' What the window starts when it closes, seen in the main program stand-in's record.
Public Class CloseTests

    Private Shared Function Installed(win As UpdateWindow) As UpdateWindow
        For Each sName In {"Xam10B_S.exe", "RebuildDB.exe"}
            File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "MainProgram.exe"), Path.Combine(Installation.Dir, sName))
        Next
        Return win
    End Function

    ' The lines the stand-in wrote in the folder given, once it has written one.
    Private Shared Function Started(sDir As String) As String()
        Dim sRecord = Path.Combine(sDir, "started.txt")
        ' Polls every 100 ms for up to 30 seconds because the started process writes its record
        ' after the click returns; an empty array means nothing was started.
        Dim dUntil = Now.AddSeconds(30)
        Do Until File.Exists(sRecord) OrElse Now > dUntil
            Threading.Thread.Sleep(100)
        Loop
        Return If(File.Exists(sRecord), File.ReadAllLines(sRecord), {})
    End Function

    <Test>
    Public Sub TheTitleBarsCloseIsCancelledAndTheCloseButtonStartsTheMainProgram()
        Dim win = Installed(New UpdateWindow(2010))
        Dialogs.Watch()

        win.Form.Close()
        ' The title bar's close is cancelled, so only btnClose_Click goes on to start the main
        ' program.
        Assert.IsFalse(win.Form.IsDisposed, "title bar's close cancelled")
        win.Raise("btnClose_Click")

        Assert.AreEqual({"Xam10B_S.exe noupdate"}, Started(Installation.Dir))
        Assert.IsEmpty(Dialogs.Seen)
    End Sub

    <Test>
    Public Sub AfterARebuildWasAskedForItIsOffered()
        Dim win = Installed(Served.Window("1, '2010-05-01', 0, 'http://update.example/Xam2010/', '-', 'rebuild', 1"))
        win.List()
        Dialogs.Watch()
        ' Answers are used in order: OK for the download count box, then Yes for the rebuild
        ' question that follows it.
        Dialogs.Answers.Enqueue(DialogResult.OK)
        Dialogs.Answers.Enqueue(DialogResult.Yes)

        win.Raise("btnDownLoad_Click")
        win.Raise("btnClose_Click")

        Assert.AreEqual({"0個のファイルをダウンロードしました。", "ここでデータベース再構築を行いますか？"}, Dialogs.Seen)
        Assert.That(Started(Installation.Dir).Single(), Does.StartWith("RebuildDB.exe "))
        ' A flag file in the work folder also marks the rebuild.
        Assert.IsTrue(File.Exists(Path.Combine(win.WorkDir, "___$$$BootRebuild$$$___.$$$")))
    End Sub

    <Test>
    Public Sub ADownloadedProgramIsStartedOnClose()
        Dim win = Installed(Served.Window("1, '2010-05-01', 2010, 'http://update.example/Xam2010/Prog/', 'Setup2010.exe', 'program', 1"))
        win.List()
        Dialogs.Watch()

        win.Raise("btnDownLoad_Click")
        win.Raise("btnClose_Click")

        Assert.That(Dialogs.Seen.Last(), Does.StartWith("更新プログラムが見つかりました。"))
        ' The program starts from the work folder, so its record is there, and the main program is
        ' not started.
        Assert.AreEqual({"Setup2010.exe"}, Started(win.WorkDir))
        Assert.IsFalse(File.Exists(Path.Combine(Installation.Dir, "started.txt")), "main program not started")
    End Sub
End Class
