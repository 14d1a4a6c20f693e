' The hidden click sequence that empties the update log.
Public Class ClearLogTests
    ''' <summary>
    ''' The seven handler calls, in order, that arm the clear; the Panel1 double-click after them
    ''' then asks before emptying the log.
    ''' </summary>
    Private Shared ReadOnly Sequence() As String = {"Panel1_Click", "ProgressBar1_Click", "Panel1_Click", "ProgressBar1_Click", "Panel1_Click", "ProgressBar1_Click", "btnClose_MouseLeave"}

    <Test>
    Public Sub TheSequenceAndADoubleClickEmptyTheLog()
        Dim win = WindowWithLog()
        Dialogs.Watch()

        For Each sHandler In Sequence
            win.Raise(sHandler)
        Next
        win.Raise("Panel1_DoubleClick")

        Assert.AreEqual({"アップデートログを消去しますか？"}, Dialogs.Seen)
        ' Both WebUpdateLog and NoLoad lose their one row.
        Assert.AreEqual({0, 0}, Counts(win))
    End Sub

    <Test>
    Public Sub AWrongClickStartsTheCountAgain()
        Dim win = WindowWithLog()
        Dialogs.Watch()

        ' An extra Panel1_Click after the third step breaks the order, and the four steps left
        ' cannot complete it, so no question is asked.
        For Each sHandler In Sequence.Take(3).Concat({"Panel1_Click"}).Concat(Sequence.Skip(3))
            win.Raise(sHandler)
        Next
        win.Raise("Panel1_DoubleClick")

        Assert.IsEmpty(Dialogs.Seen)
        Assert.AreEqual({1, 1}, Counts(win))
    End Sub

    Private Shared Function WindowWithLog() As UpdateWindow
        Dim win As New UpdateWindow(2010)
        ' One row in each table, so emptying shows as both counts falling to 0.
        UpdateWindow.MakeDB(Path.Combine(win.DB, "UpdateLog.mdb"), "", _
            "INSERT INTO WebUpdateLog VALUES (3, '2010-04-01', 'a.pdf', '2010-04-02 09:00:00', 'a', 2)", "INSERT INTO NoLoad VALUES (4)")
        Return win
    End Function

    Private Shared Function Counts(win As UpdateWindow) As Integer()
        Dim sLog = Path.Combine(win.DB, "UpdateLog.mdb")
        Return {UpdateWindow.Query(sLog, "SELECT ID FROM WebUpdateLog").Rows.Count, UpdateWindow.Query(sLog, "SELECT ID FROM NoLoad").Rows.Count}
    End Function
End Class
