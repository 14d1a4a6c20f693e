' The rules that the list of updates rests on, from a WebUpdate_B.mdb already in the work folder and the update log.
Public Class ListRulesTests

    ''' <summary>
    ''' Builds a 2010 window whose work folder holds a server list of seven rows, one for each case
    ''' named in its description column. Row 5 is for 2009, which has no data folder, because the
    ''' constructor only made one for 2010.
    ''' </summary>
    Private Shared Function WindowWithList() As UpdateWindow
        Dim win As New UpdateWindow(2010)
        UpdateWindow.MakeDB(Path.Combine(win.WorkDir, "WebUpdate_B.mdb"), "stubs/UpdateServer/WebUpdate_B.sql", _
            "INSERT INTO WebUpdate VALUES (1, '2010-05-01', 2010, 'http://update.example/PDF/', 'A.pdf', 'newer than the log', 1)", _
            "INSERT INTO WebUpdate VALUES (2, '2010-03-01', 2010, 'http://update.example/PDF/', 'B.pdf', 'older than the log', 2)", _
            "INSERT INTO WebUpdate VALUES (3, '2010-04-10', 2010, 'http://update.example/PDF/', 'C.pdf', 'not in the log', 3)", _
            "INSERT INTO WebUpdate VALUES (4, '2010-04-09', 2010, 'http://update.example/PDF/', 'D.pdf', 'not wanted', 4)", _
            "INSERT INTO WebUpdate VALUES (5, '2010-04-08', 2009, 'http://update.example/PDF/', 'E.pdf', 'year not on disk', 1)", _
            "INSERT INTO WebUpdate VALUES (6, '2010-04-07', 0, 'http://update.example/', '-', 'rebuild', 1)", _
            "INSERT INTO WebUpdate VALUES (7, '2010-04-06', 2010, 'http://update.example/MDB/', 'Index2010.MDB', 'index', 2)")
        ' The empty schema string adds these rows to the UpdateLog.mdb that the constructor made.
        ' The log dates A and B as 2010-04-01, so A (2010-05-01) is newer and B (2010-03-01) is
        ' older. NoLoad marks row 4.
        UpdateWindow.MakeDB(Path.Combine(win.DB, "UpdateLog.mdb"), "", _
            "INSERT INTO WebUpdateLog VALUES (1, '2010-04-01', 'a.PDF', '2010-04-02 09:00:00', 'a', 1)", _
            "INSERT INTO WebUpdateLog VALUES (2, '2010-04-01', 'B.pdf', '2010-04-02 09:00:00', 'b', 2)", _
            "INSERT INTO NoLoad VALUES (4)")
        Return win
    End Function

    <Test>
    Public Sub NewAndChangedFilesAreCheckedAndUnwantedOnesNot()
        Dim win = WindowWithList()

        ' Each step returns "" on success.
        Assert.AreEqual("", win.Run("Get_AllDataUpdateMDB", 2010))
        Assert.AreEqual("", win.Run("Get_AllDataLogMDB", 0))
        win.Run("SetFlg_ForUpdate")
        win.Run("SetFlg_ForAdd")
        win.Run("DspEnableUpdateData")

        ' Joins columns 2, 1, 0 and 4, which are the server row ID, the check flag, a label and
        ' the file name. The label follows the last value of each INSERT: 1 gives the first label,
        ' 2 the second, and so on. So row 7, with 2, shows the same label as priority 2.
        Dim shown = win.Grid().Rows.Cast(Of DataRow).Select(Function(r) r(2) & " " & r(1) & " " & r(0) & " " & r(4)).ToArray()
        ' Row 2 (older than its log entry) and row 5 (year not on disk) are dropped. Row 4 is kept
        ' but unchecked because NoLoad lists it. The rebuild row 6 is kept and checked.
        Assert.AreEqual({"1 True 緊急 A.pdf", "3 True 推奨 C.pdf", "4 False 任意 D.pdf", "6 True 緊急 -", "7 True 重要 Index2010.MDB"}, shown)
    End Sub

    <Test>
    Public Sub SilentModesDigitsNarrowTheList()
        Dim win = WindowWithList()
        ' With these digits, rows 5 and 6 leave the list read from the server and B.pdf moves to
        ' its end, as the assertion below records.
        win.Field("pv_sUpdateFile") = "01000100"

        Assert.AreEqual("", win.Run("Get_AllDataUpdateMDB", 2010))

        ' strctWebUpdate is read by reflection and cast to the form's own WEB_UPDATE array.
        Dim list = DirectCast(win.Field("strctWebUpdate"), frmWebUpdate.WEB_UPDATE())
        Assert.AreEqual({"A.pdf", "C.pdf", "D.pdf", "Index2010.MDB", "B.pdf"}, list.Select(Function(w) w.sFileName).ToArray())
    End Sub
End Class
