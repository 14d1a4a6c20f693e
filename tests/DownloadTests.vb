' The list fetched from the update server's stand-in, and the download of the checked files.
Public Class DownloadTests
    ''' <summary>
    ''' Five list rows, one per priority 1 to 4 plus a program at priority 1; the last field is the
    ''' priority.
    ''' </summary>
    Private Shared ReadOnly Rows() As String = {
        "1, '2010-05-01', 2010, 'http://update.example/Xam2010/Doc/PDF/', 'A001x.pdf', 'A', 1",
        "2, '2010-05-01', 2010, 'http://update.example/Xam2010/Doc/Word/', 'B001x.doc', 'B', 2",
        "3, '2010-05-01', 2010, 'http://update.example/Xam2010/Doc/TXT/', 'C001x10.txt', 'C', 3",
        "4, '2010-05-01', 2010, 'http://update.example/Xam2010/Doc/PDF/', 'D001x.pdf', 'D', 4",
        "5, '2010-05-01', 2010, 'http://update.example/Xam2010/Prog/', 'Setup2010.exe', 'program', 1"}

    ' The window as its Load leaves it after the list.
    Private Shared Function Listed() As UpdateWindow
        Dim win = Served.Window(Rows)
        win.List()
        Return win
    End Function

    <Test>
    Public Sub TheListShowsTheNewFilesWithTheirPriorities()
        Dim win = Listed()

        Dim shown = win.Grid().Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Take(6))).ToArray()
        ' Each grid row begins with priority text, check box, ID, year, file name and text, all
        ' checked at first.
        Assert.AreEqual({"緊急 True 1 2010 A001x.pdf A", "重要 True 2 2010 B001x.doc B", "推奨 True 3 2010 C001x10.txt C",
                         "任意 True 4 2010 D001x.pdf D", "緊急 True 5 2010 Setup2010.exe program"}, shown)
    End Sub

    <Test>
    Public Sub WithoutTheServerTheListIsRefused()
        Dim win = Served.Window(Rows)
        ' With the default proxy on a free port nothing answers, so InitTable returns the site
        ' error.
        GlobalProxySelection.Select = New WebProxy("127.0.0.1", Served.FreePort())

        Assert.AreEqual(frmWebUpdate.MSG_ERRUPDATEWEBSITE, win.Run("InitTable"))
    End Sub

    <Test>
    Public Sub CheckedFilesLandInTheirFoldersAndAreLogged()
        Dim win = Listed()
        Dim sData = Path.Combine(Installation.Dir, "Data2010")
        Dim sOldDoc = Path.Combine(sData, "Word", "B001", "B001x.doc")
        Directory.CreateDirectory(Path.GetDirectoryName(sOldDoc))
        File.WriteAllText(sOldDoc, "old")
        ' Row 3 is D001x.pdf; unchecking it keeps it from download and in the grid afterwards.
        win.Grid().Rows(3)(1) = False
        Dialogs.Watch()

        win.Raise("btnDownLoad_Click")

        ' The count includes the program.
        Assert.AreEqual({"4個のファイルをダウンロードしました。"}, Dialogs.Seen)
        ' Each document lands under its type folder and a subfolder of the file name's first four
        ' characters, and is made read-only.
        For Each sFile In {"PDF/A001/A001x.pdf", "Word/B001/B001x.doc", "TXT0/C001/C001x10.txt"}
            Assert.AreEqual("served " & Path.GetFileName(sFile), File.ReadAllText(Path.Combine(sData, sFile)), sFile)
            Assert.IsTrue(File.GetAttributes(Path.Combine(sData, sFile)).HasFlag(FileAttributes.ReadOnly), sFile)
        Next
        ' The file already there is kept, renamed with .001 added, before the new copy is written.
        Assert.AreEqual("old", File.ReadAllText(sOldDoc & ".001"))
        Assert.IsFalse(File.Exists(Path.Combine(sData, "PDF", "D001", "D001x.pdf")))
        ' The program goes to the work folder, not the data folder.
        Assert.IsTrue(File.Exists(Path.Combine(win.WorkDir, "Setup2010.exe")))

        Dim sLog = Path.Combine(win.DB, "UpdateLog.mdb")
        Dim logged = UpdateWindow.Query(sLog, "SELECT ID, FileName, Priority, Date FROM WebUpdateLog ORDER BY ID").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & r(2) & " " & Format(r(3), "yyyy-MM-dd"))
        ' ID 4 is missing from the log; it is recorded in NoLoad instead and stays in the grid
        ' unchecked.
        Assert.AreEqual({"1 A001x.pdf 1 2010-05-01", "2 B001x.doc 2 2010-05-01", "3 C001x10.txt 3 2010-05-01", "5 Setup2010.exe 1 2010-05-01"}, logged)
        Assert.AreEqual(4L, UpdateWindow.Query(sLog, "SELECT ID FROM NoLoad").Rows(0)(0))
        Assert.AreEqual({"任意 False 4 2010 D001x.pdf D"}, win.Grid().Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Take(6))))
    End Sub

    <Test>
    Public Sub NothingCheckedIsSaidSo()
        Dim win = Listed()
        For Each row As DataRow In win.Grid().Rows
            row(1) = False
        Next
        Dialogs.Watch()

        win.Raise("btnDownLoad_Click")

        Assert.AreEqual({"ダウンロードできるファイルがありません。"}, Dialogs.Seen)
        ' Nothing is logged when nothing is checked.
        Assert.IsEmpty(UpdateWindow.Query(Path.Combine(win.DB, "UpdateLog.mdb"), "SELECT ID FROM WebUpdateLog").Rows)
    End Sub

    <Test>
    Public Sub StopEndsTheDownloads()
        Dim win = Listed()
        ' Stop is pressed at the first file's request; that file still completes and is logged,
        ' and no later one is.
        win.Field("webClient") = New StoppingClient With {.OnRequest = Sub() win.Raise("btnStop_Click")}
        Dialogs.Watch()

        win.Raise("btnDownLoad_Click")

        Assert.AreEqual({"アップデートを中止します。"}, Dialogs.Seen)
        Assert.AreEqual(1, UpdateWindow.Query(Path.Combine(win.DB, "UpdateLog.mdb"), "SELECT ID FROM WebUpdateLog").Rows.Count)
    End Sub

    ' A WebClient that, as a person would, presses the stop button while a file is being fetched.
    Private Class StoppingClient
        Inherits WebClient
        Public OnRequest As Action

        Protected Overrides Function GetWebRequest(address As Uri) As WebRequest
            ' Calls the stop handler on the same thread before the request is made, as a click
            ' during the fetch would.
            OnRequest()
            Return MyBase.GetWebRequest(address)
        End Function
    End Class
End Class
