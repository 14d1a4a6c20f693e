' A throw-away installation for one test: a folder, and the machine's common settings file pointing into it.
' The settings file that was there before the tests is put back after them.
<SetUpFixture>
Public Class Installation
    Private Shared ReadOnly sCommonFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), _
        "WebUpdate_B", "WebUpdate_B", "WebUpdate_BCommonSettings.config")
    Private Shared bSaved() As Byte
    Private Shared ReadOnly sMade As New List(Of String)

    Public Shared Dir As String
    'Set by the update server's stand-in: the proxy port the settings name.
    Public Shared ProxyPort As String = ""

    <OneTimeSetUp>
    Public Sub KeepSettings()
        If File.Exists(sCommonFile) Then bSaved = File.ReadAllBytes(sCommonFile)
    End Sub

    <OneTimeTearDown>
    Public Sub RestoreSettings()
        If bSaved IsNot Nothing Then
            File.WriteAllBytes(sCommonFile, bSaved)
        ElseIf File.Exists(sCommonFile) Then
            File.Delete(sCommonFile)
        End If
        For Each sDir In sMade.Concat({Served.Folder}).Where(AddressOf Directory.Exists)
            Directory.Delete(sDir, True)
        Next
    End Sub

    ' Writes the common settings: the databases in Dir/DB, the program in Dir, and a data folder for each year given.
    Public Shared Function Make(ParamArray iYears() As Integer) As XamCommonSettings
        Dir = Path.Combine(Path.GetTempPath(), "wub-" & Guid.NewGuid().ToString("N"))
        sMade.Add(Dir)
        Dim settings As New XamCommonSettings With {.databaseDir = Path.Combine(Dir, "DB"), .initInstallDir = Dir,
            .useProxy = ProxyPort <> "", .proxyURL = "127.0.0.1", .proxyPort = ProxyPort}
        Directory.CreateDirectory(settings.databaseDir)
        For Each iYear In iYears
            settings.dataDir(iYear - 2000) = Path.Combine(Dir, "Data" & iYear)
            Directory.CreateDirectory(settings.dataDir(iYear - 2000))
        Next
        XamCommonSettings.Instance = settings
        Assert.AreEqual("", XamCommonSettings.SaveToCommonXmlFile())
        Return settings
    End Function
End Class
