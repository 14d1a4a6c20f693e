' Silent mode, its alert, and what it leaves for the main program.
Public Class SilentTests

    <Test>
    Public Sub TheAlertsButtonsAndBoxSetTheirFlags()
        Dim results As New List(Of Boolean)
        ' Two passes: btnUpdate with chkNoAlert ticked, then btnLater with it left clear.
        For Each sButton In {"btnUpdate", "btnLater"}
            ' Both flags are reset on each pass, so each pair of results comes from that pass
            ' alone.
            pb_bAutoUpdate = False
            pb_bNoAlert = False
            Dialogs.Watch()
            ' The handler for frmUpdateAlert ticks the box only on the update pass, then clicks
            ' the button.
            Dialogs.Handlers("frmUpdateAlert") = Sub(frm)
                                                     If sButton = "btnUpdate" Then DirectCast(frm.Controls.Find("chkNoAlert", True)(0), CheckBox).Checked = True
                                                     DirectCast(frm.Controls.Find(sButton, True)(0), Button).PerformClick()
                                                 End Sub
            Using frmAlert As New frmUpdateAlert()
                frmAlert.ShowDialog()
            End Using
            results.AddRange({pb_bAutoUpdate, pb_bNoAlert})
        Next

        ' btnUpdate with the box ticked sets both flags; btnLater sets neither.
        Assert.AreEqual({True, True, False, False}, results)
    End Sub

    <Test>
    Public Sub TheAutomaticUpdateDownloadsAndRecordsWhereTheMainProgramReadsIt()
        Dim win = Served.Window("1, '2010-05-01', 2010, 'http://update.example/Xam2010/Doc/PDF/', 'A001x.pdf', 'A', 1")
        win.Field("pv_bSilentMode") = True
        win.Field("pv_sUpdateFile") = "00000000"
        ' Reads the served list through InitTable, then deletes its file.
        win.List()
        pb_bAutoUpdate = True
        Dialogs.Watch()

        ' Records mode 3, which is read back from the registry below with a time within a minute
        ' of now.
        RecordWebUpdateMode(3)
        win.Raise("btnDownLoad_Click")
        win.Raise("btnClose_Click")
        ' Reset so that later tests do not start in automatic mode.
        pb_bAutoUpdate = False

        ' The subfolder A001 matches the first four characters of A001x.pdf.
        Assert.IsTrue(File.Exists(Path.Combine(Installation.Dir, "Data2010", "PDF", "A001", "A001x.pdf")))
        Assert.IsFalse(win.Control("btnDownLoad").Visible)
        Using reg = Registry.LocalMachine.OpenSubKey(String.Join(Path.DirectorySeparatorChar, {"Software", "WebUpdate_B", "WebUpdate_B"}))
            Assert.AreEqual(3, reg.GetValue("WebUpdateMode"))
            Assert.That(CDate(reg.GetValue("WebUpdateTime")), [Is].EqualTo(Now).Within(TimeSpan.FromMinutes(1)))
        End Using
    End Sub
End Class
