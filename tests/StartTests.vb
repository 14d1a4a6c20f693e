' The start, as Sub Main runs it, up to the registration check.
Public Class StartTests
    Private Const csNotRegistered As String = "ユーザー登録が済んでいませんので、アップデートできません。"
    Private Const csNoData As String = "問題データがハードディスクにコピーされていませんので、アップデートできません。"

    <Test>
    Public Sub RefusesWhenTheUserIsNotRegistered()
        ' With one year on disk, the start passes the data check and stops at registration. The
        ' work folder is made before that refusal.
        Installation.Make(2010)
        Dialogs.Watch()

        mdlMain.Main()

        Assert.That(Dialogs.Seen, Has.Member(csNotRegistered))
        Assert.That(Directory.Exists(Path.Combine(Installation.Dir, "DB", "Update")), "work folder made")
    End Sub

    <Test>
    Public Sub RefusesWhenNoYearsDataIsOnDisk()
        Installation.Make()
        Dialogs.Watch()

        mdlMain.Main()

        Assert.That(Dialogs.Seen, Has.Member(csNoData))
        ' The data message without the registration message shows that the data check comes first.
        Assert.That(Dialogs.Seen, Has.No.Member(csNotRegistered))
    End Sub
End Class
