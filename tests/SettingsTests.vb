' XamCommonSettings saved and loaded back in each of its stores.
Public Class SettingsTests
    ''' <summary>
    ''' Product name passed to the file stores; the registry pair takes none.
    ''' </summary>
    Private Const csProduct As String = "WebUpdateBTests"

    <Test>
    Public Sub EachStoreGivesBackWhatWasSaved()
        ' Each store is a save function and then a load function, and each returns "" on success.
        Dim stores = New Dictionary(Of String, Func(Of String)()) From {
            {"xml", {Function() XamCommonSettings.SaveToXmlFile(csProduct), Function() XamCommonSettings.LoadFromXmlFile(csProduct)}},
            {"common xml", {Function() XamCommonSettings.SaveToCommonXmlFile(csProduct), Function() XamCommonSettings.LoadFromCommonXmlFile(csProduct)}},
            {"binary", {Function() XamCommonSettings.SaveToBinaryFile(csProduct), Function() XamCommonSettings.LoadFromBinaryFile(csProduct)}},
            {"common binary", {Function() XamCommonSettings.SaveToCommonBinaryFile(csProduct), Function() XamCommonSettings.LoadFromCommonBinaryFile(csProduct)}},
            {"registry", {Function() XamCommonSettings.SaveToRegistry(), Function() XamCommonSettings.LoadFromRegistry()}}}

        For Each store In stores
            ' Index 10 of dataDir is the year 2010, as Installation.Make stores each year at iYear
            ' - 2000.
            Dim saved As New XamCommonSettings With {.databaseDir = "D:\Xam\DB", .useProxy = True, .proxyPort = "8080", .installDate = #4/1/2010#}
            saved.dataDir(10) = "D:\Xam\2010"
            XamCommonSettings.Instance = saved
            Assert.AreEqual("", store.Value(0)(), store.Key & " save")
            ' Replaced by empty settings before loading, so the checks below pass only if the load
            ' filled them in.
            XamCommonSettings.Instance = New XamCommonSettings()

            Assert.AreEqual("", store.Value(1)(), store.Key & " load")

            Dim loaded = XamCommonSettings.Instance
            ' Loading puts a new object in Instance rather than reusing the saved one.
            Assert.AreNotSame(saved, loaded, store.Key)
            Assert.AreEqual({"D:\Xam\DB", "8080", "D:\Xam\2010"}, {loaded.databaseDir, loaded.proxyPort, loaded.dataDir(10)}, store.Key)
            Assert.AreEqual(#4/1/2010#, loaded.installDate, store.Key)
            Assert.IsTrue(loaded.useProxy, store.Key)
        Next
    End Sub

    <Test>
    Public Sub LoadingAMissingFileReturnsItsMessageAndKeepsTheSettings()
        Dim current As New XamCommonSettings With {.databaseDir = "kept"}
        XamCommonSettings.Instance = current

        ' The GUID in the name makes sure no such file exists.
        Dim sMessage = XamCommonSettings.LoadFromXmlFile("WebUpdateBNoSuchFile" & Guid.NewGuid().ToString("N"))

        Assert.That(sMessage, [Is].Not.Empty)
        ' On failure, Instance is left as it was.
        Assert.AreSame(current, XamCommonSettings.Instance)
    End Sub
End Class
