Namespace WebUpdateB
Public Module mdlCommon

    'UpdateLog.mdb の WebUpdateLog テーブルの１レコード
    Public Structure UPDATE_LOG
        Dim iID As Integer
        Dim dDate As Date
        Dim sFileName As String
        Dim dUpdDate As Date
        Dim sText As String
        Dim iPriority As Integer
    End Structure
    'ログがない時は Nothing
    Public strctUpdateLog() As UPDATE_LOG

    'インストール情報（XamCommonSettings から）
    Public Structure MY_SUBJECT
        Dim sDatabaseDir As String
        Dim sInitInstallDir As String
        Dim sInstallDirMain As String
        Dim sUserLevel As String
        Dim sSerialKey As String
        ''' <summary>
        ''' An entry for 2004 sits at index 4; the array may be Nothing or shorter than eleven
        ''' entries, and IsDataDirExists reads either case as no data.
        ''' </summary>
        Dim sDataDir() As String    '添字は 年度 - 2000
    End Structure
    Public strctMySubject As MY_SUBJECT

    '問題データがハードディスクにある年度
    Public Structure ENABLED_YEAR
        ''' <summary>
        ''' Filled by SetYear_Of_Enabled: each flag is True only when that year's data folder is set
        ''' and exists.
        ''' </summary>
        Dim b2000 As Boolean
        Dim b2001 As Boolean
        Dim b2002 As Boolean
        Dim b2003 As Boolean
        Dim b2004 As Boolean
        Dim b2005 As Boolean
        Dim b2006 As Boolean
        Dim b2007 As Boolean
        Dim b2008 As Boolean
        Dim b2009 As Boolean
        Dim b2010 As Boolean
    End Structure
    Public pv_strctEnabled As ENABLED_YEAR

    '重要度 1～4 の表示
    Public pb_sPriorityText() As String = New String() {"緊急", "重要", "推奨", "任意"}

    Public pb_bUseProxy As Boolean
    Public pb_sProxyURL As String = ""
    Public pb_sProxyPort As String = ""

    Public pb_bAutoUpdate As Boolean    'frmUpdateAlert で「アップデート」
    Public pb_bNoAlert As Boolean       'frmUpdateAlert で「今後表示しない」
    Public pb_nWebUpdateInfo As Integer

    ''' <summary>
    ''' Loads the common XML settings before reading Instance, and must run before
    ''' SetYear_Of_Enabled, which reads the sDataDir copied here.
    ''' </summary>
    Public Sub Set_SubjectCode()
        Dim settings As XamCommonSettings
        Dim principal As New WindowsPrincipal(WindowsIdentity.GetCurrent())

        XamCommonSettings.LoadFromCommonXmlFile()
        settings = XamCommonSettings.Instance

        strctMySubject.sDatabaseDir = settings.databaseDir
        strctMySubject.sInitInstallDir = settings.initInstallDir
        ' Both install-folder fields start from initInstallDir.
        strctMySubject.sInstallDirMain = settings.initInstallDir
        strctMySubject.sSerialKey = settings.serialKey
        strctMySubject.sDataDir = settings.dataDir
        ' The level follows only membership of the Windows Administrators role.
        strctMySubject.sUserLevel = IIf(principal.IsInRole(WindowsBuiltInRole.Administrator), "admin", "user")

        pb_bUseProxy = settings.useProxy
        pb_sProxyURL = settings.proxyURL
        pb_sProxyPort = settings.proxyPort
    End Sub

    ''' <summary>
    ''' Refreshes all eleven flags on every call and returns True when at least one year has data.
    ''' </summary>
    Public Function SetYear_Of_Enabled() As Boolean
        With pv_strctEnabled
            .b2000 = IsDataDirExists(2000)
            .b2001 = IsDataDirExists(2001)
            .b2002 = IsDataDirExists(2002)
            .b2003 = IsDataDirExists(2003)
            .b2004 = IsDataDirExists(2004)
            .b2005 = IsDataDirExists(2005)
            .b2006 = IsDataDirExists(2006)
            .b2007 = IsDataDirExists(2007)
            .b2008 = IsDataDirExists(2008)
            .b2009 = IsDataDirExists(2009)
            .b2010 = IsDataDirExists(2010)
            Return .b2000 Or .b2001 Or .b2002 Or .b2003 Or .b2004 Or .b2005 Or _
                .b2006 Or .b2007 Or .b2008 Or .b2009 Or .b2010
        End With
    End Function

    Private Function IsDataDirExists(ByVal iYear As Integer) As Boolean
        Dim sDataDir() As String = strctMySubject.sDataDir

        ' A year past the array's end is absent: with six entries UBound is 5, so 2006 at index 6
        ' returns False before any indexing.
        If sDataDir Is Nothing OrElse UBound(sDataDir) < iYear - 2000 Then
            Return False
        End If
        ' An empty entry is absent without a disk check; otherwise the folder must exist at call
        ' time.
        Return sDataDir(iYear - 2000) <> "" AndAlso Directory.Exists(sDataDir(iYear - 2000))
    End Function

    Public Function IsUserRegistDone() As Boolean
        Return XamCommonSettings.Instance.userName <> "" AndAlso XamCommonSettings.Instance.regKey <> ""
    End Function

    ''' <summary>
    ''' Returns the text to append, not a Boolean: empty when sPath ends in \ or /, otherwise the
    ''' platform separator.
    ''' </summary>
    Public Function IsAppendSeparator(ByVal sPath As String) As String
        Select Case Strings.Right(sPath, 1)
            Case "\", "/"
                Return ""
            Case Else
                Return Path.DirectorySeparatorChar
        End Select
    End Function

    '文中の最初の http:// または https:// のアドレス
    Public Function GetURL(ByVal sText As String) As String
        ' Appending an empty string turns Nothing into text; the match runs over printable ASCII
        ' minus ()<>"', so it stops at a space, a bracket or a Japanese character, and no address
        ' gives an empty string.
        Return Regex.Match(sText & "", "https?://[\x21-\x7E-[()<>""']]+").Value
    End Function

    Public Sub RecordWebUpdateTime()
        Using reg As Microsoft.Win32.RegistryKey = XamCommonSettings.GetSettingRegistry()
            ' Writes the time as yyyy/MM/dd HH:mm:ss text; Using disposes the key after the write.
            reg.SetValue("WebUpdateTime", Now.ToString("yyyy/MM/dd HH:mm:ss"))
        End Using
    End Sub

    Public Sub RecordWebUpdateMode(ByVal iMode As Integer)
        Using reg As Microsoft.Win32.RegistryKey = XamCommonSettings.GetSettingRegistry()
            reg.SetValue("WebUpdateMode", iMode)
        End Using
    End Sub

End Module
End Namespace
