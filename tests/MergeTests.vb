' A downloaded index database merged into the installed ones.
Public Class MergeTests

    <Test>
    Public Sub ADownloadedIndexIsMergedIntoTheInstalledDatabases()
        Dim win As New UpdateWindow(2010)
        Dim sIndex = Path.Combine(win.DB, "IndexTbl_B.mdb")
        Dim sMaster = Path.Combine(win.DB, "IndexTbl_B_Master.mdb")
        ' The installed index holds old rows for B1, F1 and U1, plus a 2009 YearSelect row that is
        ' selected (1).
        UpdateWindow.MakeDB(sIndex, "", _
            "INSERT INTO BunruiIndex VALUES ('B1','1','D','C','old','old2')", _
            "INSERT INTO FileIndex VALUES ('F1','2009','U1','1','n','g','G','old')", _
            "INSERT INTO UnivIndex VALUES ('U1','old','ふりがな','13','a','1')", _
            "INSERT INTO YearSelect VALUES (2009, 1)")
        ' The installed F1 row carries the user memo 'my note', which the merge is expected to
        ' keep.
        UpdateWindow.MakeDB(sMaster, "", "INSERT INTO MainIndex VALUES ('F1','1','2009','U1','1','1','1','1','0','0','0','0','0','0','0','k','n','old','my note','x',0)")
        ' The schema string joins two files with '|', so the download holds all four tables. It
        ' replaces B1, F1 and U1, with NULLs in some columns, and adds B2, F2 and U2.
        UpdateWindow.MakeDB(Path.Combine(win.WorkDir, "Index2010.mdb"), "src/Database/IndexTbl_B.sql|src/Database/IndexTbl_B_Master.sql", _
            "INSERT INTO BunruiIndex VALUES ('B1','1','D','C','new',NULL), ('B2','2','D','C','added','a2')", _
            "INSERT INTO FileIndex VALUES ('F1','2010','U1','1','n','g','G','new'), ('F2','2010','U2','2','n','g','G','added')", _
            "INSERT INTO UnivIndex VALUES ('U1','new',NULL,'13','a','1'), ('U2','added','ふりがな','01','a','1')", _
            "INSERT INTO MainIndex VALUES ('F1','1','2010','U1','1','1','1','1',NULL,'0','0','0','0','0','0','k','n','new','server memo','x',0)," & _
            " ('F2','1','2010','U2','1','1','1','2','0','0','0','0','0','0','0','k','n','added','server memo','x',0)")

        Assert.AreEqual("", win.Run("MoveDocumentFiles"))

        ' SQLite's || yields NULL if any part is NULL, and CStr fails on DBNull. So "B1 new  "
        ' shows that the downloaded NULL was stored as empty text, not left NULL and not left as
        ' the old value.
        Assert.AreEqual({"B1 new  ", "B2 added a2"}, Rows(sIndex, "SELECT BunruiCode || ' ' || BunruiName || ' ' || BunruiName2 FROM BunruiIndex ORDER BY 1"))
        Assert.AreEqual({"F1 2010 new", "F2 2010 added"}, Rows(sIndex, "SELECT FileID || ' ' || NendoCode || ' ' || NyushiInfo FROM FileIndex ORDER BY 1"))
        ' U1's old furigana is replaced by the empty value from the download rather than kept.
        Assert.AreEqual({"U1 new  ", "U2 added ふりがな"}, Rows(sIndex, "SELECT UnivCode || ' ' || UnivName || ' ' || Furigana FROM UnivIndex ORDER BY 1"))
        ' IFNULL turns a NULL memo into one space. So F2's three spaces mean its memo is NULL, not
        ' 'server memo'. F1 keeps the installed 'my note'.
        Assert.AreEqual({"F1 2010 new my note 0", "F2 2010 added   0"}, Rows(sMaster, "SELECT FileID || ' ' || NendoCode || ' ' || ExamText || ' ' || IFNULL(MainMemo, ' ') || ' ' || Bunrui2 FROM MainIndex ORDER BY 1"))
        ' The 2009 year selection is cleared.
        Assert.AreEqual({"False"}, Rows(sIndex, "SELECT [Select] FROM YearSelect"))
        Assert.IsTrue(win.Field("pv_bBootRebuildDB"), "rebuild asked for")
        ' The merged download is removed from the work folder.
        Assert.IsFalse(File.Exists(Path.Combine(win.WorkDir, "Index2010.mdb")))
    End Sub

    <Test>
    Public Sub AMissingInstalledDatabaseGivesItsMessage()
        Dim win As New UpdateWindow(2010)
        Dim sMissing = Path.Combine(win.DB, "Missing.mdb")

        ' A missing installed file comes back as a message containing its path, not as an
        ' exception.
        Assert.AreEqual("ファイル[" & sMissing & "]がありません", win.Run("UpdateMDB", sMissing, Path.Combine(win.DB, "IndexTbl_B.mdb")))

        ' A merge that fails is not reported as done, so the download is neither logged nor taken as made.
        File.Delete(Path.Combine(win.DB, "IndexTbl_B.mdb"))
        ' With IndexTbl_B.mdb deleted, MoveDocumentFiles meets the same missing-file case through
        ' the download.
        UpdateWindow.MakeDB(Path.Combine(win.WorkDir, "Index2010.mdb"), "src/Database/IndexTbl_B.sql")
        Dialogs.Watch()
        Assert.That(win.Run("MoveDocumentFiles"), Does.EndWith("IndexTbl_B.mdb]がありません"))
        Assert.AreEqual({"データベースファイルのアップデートに失敗しました。"}, Dialogs.Seen)
    End Sub

    ''' <summary>
    ''' Takes column 0 of each row as a string. A NULL here would make CStr throw, hence the IFNULL
    ''' above.
    ''' </summary>
    Private Shared Function Rows(sFile As String, sSql As String) As String()
        Return UpdateWindow.Query(sFile, sSql).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function
End Class
