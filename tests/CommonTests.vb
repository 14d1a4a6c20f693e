' The rules of mdlCommon (and frmWebUpdate's GetYearByFileName) that the jobs rest on.
Public Class CommonTests

    <Test>
    Public Sub SetSubjectCodeCopiesTheCommonSettings()
        Dim settings = Installation.Make(2004)
        settings.serialKey = "1234-5678"
        settings.useProxy = True
        settings.proxyURL = "127.0.0.1"
        settings.proxyPort = "3128"
        ' The settings are saved and Instance replaced by an empty one, so the values checked
        ' below can only come from reloading the file.
        XamCommonSettings.SaveToCommonXmlFile()
        XamCommonSettings.Instance = New XamCommonSettings()

        mdlCommon.Set_SubjectCode()

        With strctMySubject
            ' Both install folders come from initInstallDir, and dataDir(4) checks the 2004 entry.
            Assert.AreEqual({settings.databaseDir, Installation.Dir, Installation.Dir, "1234-5678", settings.dataDir(4)}, _
                {.sDatabaseDir, .sInitInstallDir, .sInstallDirMain, .sSerialKey, .sDataDir(4)})
            ' The test expects admin only when run as the root user.
            Assert.AreEqual(If(Environment.UserName = "root", "admin", "user"), .sUserLevel)
        End With
        Assert.AreEqual({True, "127.0.0.1", "3128"}, {pb_bUseProxy, pb_sProxyURL, pb_sProxyPort})
    End Sub

    <Test>
    Public Sub AYearIsEnabledWhenItsDataFolderExists()
        Dim settings = Installation.Make(2004)
        ' 2000 is expected absent, 2001 to 2003 are empty, 2004 exists, 2005 names a missing
        ' folder, and 2006 to 2010 lie past the array's end.
        strctMySubject.sDataDir = {settings.dataDir(0), "", "", "", settings.dataDir(4), Path.Combine(Installation.Dir, "missing")}

        Assert.IsTrue(SetYear_Of_Enabled())
        Assert.AreEqual({False, True, False, False}, {pv_strctEnabled.b2000, pv_strctEnabled.b2004, pv_strctEnabled.b2005, pv_strctEnabled.b2010})

        ' Clearing the 2004 entry leaves no year with data, so the function returns False.
        strctMySubject.sDataDir(4) = ""
        Assert.IsFalse(SetYear_Of_Enabled())
    End Sub

    <Test>
    Public Sub ASeparatorIsAddedOnlyWhereNoneEndsThePath()
        Assert.AreEqual("", IsAppendSeparator("C:\Xam\"))
        Assert.AreEqual("", IsAppendSeparator("http://update.example/PDF/"))
        Assert.AreEqual(Path.DirectorySeparatorChar.ToString(), IsAppendSeparator("C:\Xam"))
    End Sub

    <Test>
    Public Sub GetURLFindsTheFirstAddressInAText()
        Assert.AreEqual("https://update.example/info/2010.html", GetURL("詳しくはhttps://update.example/info/2010.html をご覧ください。http://other.example/"))
        ' Full-width brackets end the address because they fall outside printable ASCII; the query
        ' string is kept.
        Assert.AreEqual("http://update.example/a?b=1", GetURL("（http://update.example/a?b=1）"))
        Assert.AreEqual("http://update.example/a.html", GetURL("A (http://update.example/a.html)"))
        Assert.AreEqual("http://update.example/c.html", GetURL("<http://update.example/c.html>"))
        ' Only http and https count, so an ftp address gives an empty string.
        Assert.AreEqual("", GetURL("アドレスなし ftp://update.example/"))
    End Sub

    <Test>
    Public Sub GetYearByFileNameTakesTheYearFromTheFetchedList()
        Dim frm As New frmWebUpdate()
        ' The list and the lookup are private, so reflection sets strctWebUpdate and calls
        ' GetYearByFileName directly.
        Dim fList = GetType(frmWebUpdate).GetField("strctWebUpdate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        fList.SetValue(frm, New frmWebUpdate.WEB_UPDATE() {
            New frmWebUpdate.WEB_UPDATE With {.sFileName = "T001_2009.pdf", .iYear = 2009},
            New frmWebUpdate.WEB_UPDATE With {.sFileName = "T001_2010.PDF", .iYear = 2010}})
        Dim getYear = GetType(frmWebUpdate).GetMethod("GetYearByFileName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

        ' The name is matched without regard to case: t001_2010.pdf finds the entry listed as
        ' T001_2010.PDF.
        Assert.AreEqual(2010, getYear.Invoke(frm, {"t001_2010.pdf"}))
        Assert.AreEqual(2009, getYear.Invoke(frm, {"T001_2009.pdf"}))
        frm.Dispose()
    End Sub
End Class
