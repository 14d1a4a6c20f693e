' The update log, newest first, in frmWebUpdHistory.
Public Class HistoryTests

    <Test>
    Public Sub TheHistoryShowsTheLogNewestFirst()
        ' The rows go in oldest first, so the newest-first order in the grid comes from the
        ' program's loading, not from insertion.
        Dim win As New UpdateWindow(2010)
        UpdateWindow.MakeDB(Path.Combine(win.DB, "UpdateLog.mdb"), "", _
            "INSERT INTO WebUpdateLog VALUES (3, '2010-04-01 00:00:00', 'old.pdf', '2010-04-02 09:00:00', 'old', 2)", _
            "INSERT INTO WebUpdateLog VALUES (7, '2010-05-01 00:00:00', 'new.pdf', '2010-05-02 09:00:00', 'new', 1)")
        Dim shown As New List(Of String)
        Dialogs.Watch()
        ' The history form is modal, so this handler reads its grid and closes it; the watcher
        ' hands it over once.
        Dialogs.Handlers("frmWebUpdHistory") = Sub(frm)
                                                   Dim dg = DirectCast(frm.Controls.Find("dgHistory", True)(0), DataGrid)
                                                   For Each row As DataRow In DirectCast(dg.DataSource, DataSet).Tables(dg.DataMember).Rows
                                                       shown.Add(String.Join(" ", row.ItemArray))
                                                   Next
                                                   frm.Close()
                                               End Sub

        win.Raise("btnHistory_Click")

        ' Dates show as yyyy/MM/dd HH:mm:ss and yyyy/MM/dd, and priority 1 as 緊急.
        Assert.AreEqual({"2010/05/02 09:00:00 new.pdf new 緊急 2010/05/01", "2010/04/02 09:00:00 old.pdf old 重要 2010/04/01"}, shown)
        Assert.IsEmpty(Dialogs.Seen)
    End Sub

    <Test>
    Public Sub AnEmptyLogIsSaidSo()
        Dim win As New UpdateWindow(2010)
        Dialogs.Watch()

        ' With no log rows, a message box appears instead of the history form.
        win.Raise("btnHistory_Click")

        Assert.AreEqual({"現在ログはありません"}, Dialogs.Seen)
    End Sub
End Class
