Option Compare Binary
Option Explicit On 

Imports System.Net
Imports System.Threading
Imports WebUpdateB.mdlCommon
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System
Imports System.IO
Imports System.Windows.Forms

Namespace WebUpdateB
''' <summary>
''' Main update form. During Load it checks the command line, the running processes, the user level,
''' the registration and the proxy. It then downloads the update list database and shows the entries
''' that still apply. The download button fetches each checked file, moves it into place and records
''' it in the update log. The Closed handler then starts either a downloaded installer, the database
''' rebuild program or the main program.
''' </summary>
Public Class frmWebUpdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gate read by the Closing handler. Every programmatic close path sets this to True just
    ''' before calling Me.Close; any close without it is cancelled.
    ''' </summary>
    Private bFinished As Boolean
    ''' <summary>
    ''' One shared client serves the list database download and every file download. DownloadFile
    ''' blocks, so the UI only responds where the download loop calls Application.DoEvents.
    ''' </summary>
    Private webClient As New WebClient()

    ''' <summary>
    ''' Set when the last command-line argument contains "silent" in any letter case. When set, most
    ''' message boxes are suppressed, and together with pb_bAutoUpdate it drives the compact
    ''' unattended path at the end of Load.
    ''' </summary>
    Private pv_bSilentMode As Boolean = False
    ''' <summary>
    ''' Eight-character digit code taken from between brackets in the last argument. The first three
    ''' characters choose the filter in Get_AllDataUpdateMDB; characters 3 to 7 switch file kinds on
    ''' only for the "010" code. It stays "" when no argument is given, and is padded to eight
    ''' characters whenever one is.
    ''' </summary>
    Private pv_sUpdateFile As String
    Private pv_bIsTestMode As Boolean
    ''' <summary>
    ''' Holds only a bare file name until SetPath prefixes the database directory. SetPath must
    ''' therefore run exactly once, before any log access; a second call would prefix the directory
    ''' twice.
    ''' </summary>
    Private pv_sLogFileName As String = "UpdateLog.mdb"
    ''' <summary>
    ''' Name of the update list database. It is downloaded into the work directory, read into
    ''' strctWebUpdate and then deleted.
    ''' </summary>
    Private Const pv_csWebUpdateFileName As String = "WebUpdate_B.mdb"
    Private Const pv_csURL_UpdMdb2010 As String = "http://update.example/Xam2010/1zb7OeAj/TestDoc_B/"
    ''' <summary>
    ''' Template for years other than the current year and the 2004 year. Get_UpdateMdb replaces
    ''' "####" with the four-digit year, and test mode swaps the /Update/ segment for /Test/.
    ''' </summary>
    Private Const pv_csURL_UpdMdb As String = "http://update.example/Xam####/Update/TestDoc_B/"
    Private Const pv_csURL_UpdMdb2004 As String = "http://update.example/Xam2004/Update/Aug/TestDoc_B/"
    ''' <summary>
    ''' Database directory plus "Update\", ending in a separator so that file names can be appended
    ''' directly. Every download lands here, and MoveDocumentFiles processes every file it finds
    ''' here.
    ''' </summary>
    Private pv_sWorkDir As String
    ''' <summary>
    ''' Current year. InitTable always passes this value, so Get_UpdateMdb takes its first branch
    ''' and Get_AllDataUpdateMDB selects the Priority column and skips the extension exclusions.
    ''' </summary>
    Private Const pv_clNendo As Integer = 2010
    Private Const pv_csDS_WebUpdate As String = "DS_WebUpdate"
    ''' <summary>
    ''' Used both as the DataTable name in DspEnableUpdateData and as the MappingName of the grid's
    ''' table style in SetDataGrid. The two must match, otherwise the DataGrid ignores the column
    ''' styles.
    ''' </summary>
    Private Const pv_csDT_WebUpdate As String = "WebUpdate"
    Private Const pv_csDS_UpdateLog As String = "DS_WebUpdateLog"
    Private Const pv_csDT_UpdateLog As String = "WebUpdateLog"
    ''' <summary>
    ''' In-memory table name for the NoLoad query. The IDs it returns are copied into pv_iUnLoadID.
    ''' </summary>
    Private Const pv_csDT_NoLoad As String = "NoLoad"

    ''' <summary>
    ''' Held from Load until the Closed handler closes it. The "Global\" prefix makes a second
    ''' instance fail to acquire it even from another session.
    ''' </summary>
    Private objMutex As Threading.Mutex  '多重実行禁止 Mutex
    ''' <summary>
    ''' Used only as a probe. Each named mutex is taken and released at once to test whether another
    ''' program currently holds it.
    ''' </summary>
    Private objMutex_S As Threading.Mutex  'Xam2010.exeがいる場合、起動できない

    ''' <summary>
    ''' Returned by Get_UpdateMdb when the download fails. Load compares the message by value and
    ''' shows this one even in silent mode.
    ''' </summary>
    Public Const MSG_ERRUPDATEWEBSITE As String = "Webアップデート用のサーバーにアクセスできませんでした"

    ''' <summary>
    ''' One row of the update list. bFlg means the entry is checked for download; iPriority runs
    ''' from 1 to 4 for rows that get displayed.
    ''' </summary>
    Public Structure WEB_UPDATE
        Dim iID As Integer
        Dim dDate As Date
        Dim iYear As Integer
        Dim sPath As String
        Dim sFileName As String
        Dim sText As String
        Dim bFlg As Boolean
        Dim iPriority As Integer
    End Structure
    ''' <summary>
    ''' Filled by Get_AllDataUpdateMDB in the query order (newest date first), then flagged by
    ''' SetFlg_ForUpdate and SetFlg_ForAdd. GetYearByFileName also looks file years up here.
    ''' </summary>
    Private strctWebUpdate() As WEB_UPDATE
    ''' <summary>
    ''' IDs read from the NoLoad table, that is, rows left unchecked on the previous download.
    ''' DspEnableUpdateData clears the check on any entry whose ID appears here.
    ''' </summary>
    Private pv_iUnLoadID() As Integer

    Private Const pb_csMsgTitle_01 As String = "エラー"
    Private Const pb_csMsgTitle_02 As String = "メッセージ"

    Private Declare Function GetSystemMenu Lib "USER32.DLL" (ByVal hWnd As IntPtr, _
    ByVal bRevert As Integer) As IntPtr
    Private Declare Function RemoveMenu Lib "USER32.DLL" (ByVal hMenu As IntPtr, _
    ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer
    ''' <summary>
    ''' Standard Win32 system-command ID for Close. Used with MF_BYCOMMAND so RemoveMenu treats it
    ''' as a command ID rather than a menu position.
    ''' </summary>
    Private Shared SC_CLOSE As Integer = &HF060
    Private Shared MF_BYCOMMAND As Integer = &H0

    Private Const pv_csMsg_01 As String = "Xamのメニュー以外のプログラムをすべて終了してください。"
    Private Const pv_csMsg_02 As String = "アップデートできるファイルは現在ありません。"
    Private Const pv_csMsg_03 As String = "ユーザー登録が済んでいませんので、アップデートできません。"
    Private Const pv_csMsg_04 As String = "ダウンロードできるファイルがありません。"
    Private Const pv_csMsg_05 As String = "データベースファイルのアップデートに失敗しました。"
    ''' <summary>
    ''' Row count of the last list query. Load and InitTable test it before touching strctWebUpdate,
    ''' because that array keeps its old contents when a query returns no rows.
    ''' </summary>
    Private pv_iWebUpdateNum As Integer
    ''' <summary>
    ''' Row count of the last log query. SetFlg_ForUpdate exits at once when it is zero, and
    ''' SetFlg_ForAdd skips its log search.
    ''' </summary>
    Private pv_iUpdatelogNum As Integer
    ''' <summary>
    ''' Set when a downloaded .mdb was merged, when a .doc or .jtd file was placed, or when a "-"
    ''' entry was processed. The Closed handler then writes the marker file and offers the rebuild.
    ''' </summary>
    Private pv_bBootRebuildDB As Boolean
    ''' <summary>
    ''' Set by MoveDocumentFiles when an .exe was downloaded. The Closed handler then launches
    ''' pv_sUpdateProgramFile instead of the rebuild program or the main program.
    ''' </summary>
    Private pv_bProgramUpdate As Boolean = False
    Private pv_sUpdateProgramFile As String = ""

    'ダウンロードファイル一覧の表の列名
    Private pv_sTbl1MappingName() As String = _
       New String() {"重要度", "ﾁｪｯｸ", "No．", "年度", "ファイル名", "内容", "URL", "連番", "更新日"}
    'ダウンロード中止フラグ
    Private pv_bStopFlg As Boolean

    ''' <summary>
    ''' The counter only reaches 7 through this exact sequence: panel click, progress bar click,
    ''' panel, bar, panel, bar, then the pointer leaving the close button. After that, a
    ''' double-click on the panel offers to erase the log. Any action out of turn resets it to 0.
    ''' </summary>
    Private pv_iEnableFlg As Integer = 0  'アップデートログ消去処理を可能にするフラグ
    '0.初期化後、７回目にダブルクリックすると可になる
    '1.第１回目のクリックが完了
    '2.第2回目のクリックが完了
    '3.第3回目のクリックが完了
    '4.第4回目のクリックが完了
    '5.第5回目のクリックが完了
    '6.第6回目のクリックが完了
    '7.第7回目のクリックが完了

    Public Sub New()
        ' The system menu handle comes from Me.Handle, so the window handle is created here, right
        ' after InitializeComponent.
        Dim hMenu As IntPtr

        InitializeComponent()

        '閉じるボタン削除
        hMenu = GetSystemMenu(Me.Handle, 0)
        ' Removes Close from the system menu, which also disables the title-bar close box.
        ' frmWebUpdate_Closing still cancels any close that is not flagged by bFinished.
        RemoveMenu(hMenu, SC_CLOSE, MF_BYCOMMAND)
    End Sub

    ''' <summary>
    ''' Runs after every accepted close. It clears the work files and releases the single-instance
    ''' mutex, then decides which follow-up program to start: a downloaded installer, the rebuild
    ''' program, or the main program.
    ''' </summary>
    Private Sub frmWebUpdate_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Dim bNoExec As Boolean
        Dim sAPName As String

        ' Deletes .mdb, .doc, .jtd, .pdf and .txt files but not .exe files. A downloaded installer
        ' therefore survives in the work directory long enough to be launched below.
        Call Del_AllWork()
        objMutex.Close()

        ' Failures while recording the auto-update time are ignored so that the follow-up program
        ' still starts.
        If pb_bAutoUpdate Then
            Try
                RecordWebUpdateTime()
            Catch ex As Exception
                'ここは無処理
            End Try
        End If

        sAPName = ""
        bNoExec = False

        ' Creates an empty marker file in the work directory whose presence records that a rebuild
        ' is pending. Only its existence is written here; the file is closed at once.
        If pv_bBootRebuildDB Then
            Dim fs As System.IO.FileStream = Nothing
            Try
                fs = System.IO.File.Create(strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & _
                    "Update\___$$$BootRebuild$$$___.$$$")

            Finally
                If fs IsNot Nothing Then
                    fs.Close()
                End If
            End Try
        End If

        ' An installer takes precedence: when one was downloaded, neither the rebuild prompt nor
        ' the main-program restart happens in this run.
        If pv_bProgramUpdate Then
            MessageBox.Show("更新プログラムが見つかりました。" & ControlChars.CrLf & _
                "自動的にインストールします。" & ControlChars.CrLf & ControlChars.CrLf & _
                "更新プログラムのインストール途中で[キャンセル]された場合は、" & ControlChars.CrLf & _
                "改めて「" & pv_sUpdateProgramFile & "」を実行してください。", pb_csMsgTitle_02, _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Try
                System.Diagnostics.Process.Start(pv_sUpdateProgramFile)
            Catch ex As Exception
                MessageBox.Show("更新プログラムが起動できません", pb_csMsgTitle_01, _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Else
            'ＤＢ再構築処理
            If pv_bBootRebuildDB Then
                ' If the user answers No, bNoExec stays False, so neither the rebuild program nor
                ' the main program is started.
                If DialogResult.Yes = MessageBox.Show("ここでデータベース再構築を行いますか？", _
                        "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                    Try
                        sAPName = strctMySubject.sInstallDirMain & IsAppendSeparator(strctMySubject.sInstallDirMain) & "RebuildDB.exe"
                        ' Started with a fixed argument. When it cannot be started, bNoExec is set
                        ' so the main program is launched instead.
                        System.Diagnostics.Process.Start(sAPName, "<REBUILD_DB_KEY>")
                    Catch ex As Exception
                        MessageBox.Show("データベース再構築プログラムが見つかりません", pb_csMsgTitle_01, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        bNoExec = True
                    End Try
                End If
            Else    'ＤＢ再構築不要（ＤＢが更新されていない）
                ' Nothing needed a rebuild, so control falls through to restarting the main
                ' program.
                bNoExec = True
            End If

            If bNoExec Then
                'システムを起動
                Try
                    ' The main program is started from the initial install directory with
                    ' "noupdate" as its argument.
                    sAPName = strctMySubject.sInitInstallDir & IsAppendSeparator(strctMySubject.sInitInstallDir) & "Xam10B_S.exe"
                    System.Diagnostics.Process.Start(sAPName, "noupdate")
                Catch ex As Exception
                    MessageBox.Show("Xam2010が起動できません", pb_csMsgTitle_01, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Startup sequence. Every failure path ends either with Application.Exit plus End, before the
    ''' form is usable, or with bFinished set and Me.Close. The order matters: SetPath must run
    ''' before SetYear_Of_Enabled and InitTable, and the proxy must be set before the first
    ''' download.
    ''' </summary>
    Private Sub frmWebUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iPos As Integer
        Dim sVersion_S As String
        ' Element 0 is the program path, so a GetUpperBound above 0 means at least one real
        ' argument. Only the last argument is inspected.
        Dim sr As String() = System.Environment.GetCommandLineArgs

        Application.EnableVisualStyles()
        Application.DoEvents()

        pv_bBootRebuildDB = False
        pv_bProgramUpdate = False
        pv_bIsTestMode = False

        Try
            pv_sUpdateFile = ""
            If 0 < sr.GetUpperBound(0) Then
                ' The leading space keeps InStr from returning 0 when the match would be at
                ' position 1, and LCase makes the test case-insensitive. For example,
                ' "SILENT[01011100]" enables silent mode.
                If 0 < InStr(LCase(" " & sr(UBound(sr))), "silent") Then
                    pv_bSilentMode = True
                End If

                If 0 < InStr(LCase(" " & sr(UBound(sr))), "[") And _
                    0 < InStr(LCase(" " & sr(UBound(sr))), "]") Then
                    Try
                        ' InStr is 1-based, so its result equals the 0-based index of the
                        ' character after "[". Eight characters are taken from there. For
                        ' "silent[01011100]", "[" is at position 7, so Substring(7, 8) gives
                        ' "01011100". With fewer than eight characters the call throws and the
                        ' value stays "".
                        pv_sUpdateFile = sr(UBound(sr)).Substring( _
                            InStr(LCase(sr(UBound(sr))), "["), 8)
                    Catch ex As Exception
                        'ここは無処理
                    End Try
                End If
                ' Pads to exactly eight characters. An empty or failed parse becomes "00000000",
                ' whose first three characters match no filter case.
                pv_sUpdateFile = Strings.Left(pv_sUpdateFile & "00000000", 8)
            End If

            'WebUpdate.Exeプログラムが起動していないかのチェック
            objMutex = New Threading.Mutex(False, "Global\WebUpdate")

            'ミューテックスの初期所有権が得られるかどうか調べる
            If objMutex.WaitOne(0, False) = False Then
                'すでにミューテックスを得ている
                Application.Exit()
                End
            End If

            'Xam2010B.Exeプログラムが起動していないかのチェック
            objMutex_S = New Threading.Mutex(False, "Global\Xam2010B")
            ' WaitOne(0) returns False at once when another process holds the mutex. The update is
            ' refused while the main program runs, because its files would be in use.
            If objMutex_S.WaitOne(0, False) = False Then
                If Not pv_bSilentMode Then
                    MessageBox.Show("Xam2010のプログラムが起動していますので、アップデートできません。" & ControlChars.CrLf & _
                        "終了してから再度実行してください。", pb_csMsgTitle_01, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                'ミューテックスの所有権を解放する
                Application.Exit()
                End
            Else
                ' The probe succeeded, so it is released right away. Holding it would block the
                ' main program from starting.
                objMutex_S.ReleaseMutex()
            End If
            ' The probe handle is closed before objMutex_S is reused for the next check.
            objMutex_S.Close()

            'RebuildDB.Exeプログラムが起動していないかのチェック
            objMutex_S = New Threading.Mutex(False, "Global\Xam2010RebuildDB.exe")
            If objMutex_S.WaitOne(0, False) = False Then
                If Not pv_bSilentMode Then
                    MessageBox.Show("データベース再構築プログラムが起動していますので、アップデートできません。" & ControlChars.CrLf & _
                        "終了してから再度実行してください。", pb_csMsgTitle_01, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                'ミューテックスの所有権を解放する
                Application.Exit()
                End
            Else
                objMutex_S.ReleaseMutex()
            End If
            objMutex_S.Close()

            ' In silent mode the form stays hidden until the compact auto-update layout below
            ' shows it.
            If Not pv_bSilentMode Then
                Me.Show()    'frmUpdateAlertで表示するためhideしない
            Else
                Me.Hide()
            End If
            Call DelFocus()    'フォーカスを削除

            ' バージョンを取得して、
            ' フォームのタイトルキャプションに表示する。
            sVersion_S = Me.ProductVersion
            iPos = sVersion_S.IndexOf(".")
            iPos = sVersion_S.IndexOf(".", iPos + 1)
            sVersion_S = sVersion_S.Substring(0, iPos)
            Me.Text = Me.Text & " Ver" & sVersion_S

            btnDownLoad.Enabled = False
            btnStop.Enabled = False
            btnHistory.Enabled = False
            btnClose.Enabled = True

            Me.Cursor = Cursors.WaitCursor

            ' Fills strctMySubject, whose directories, user level and serial key are read by every
            ' later step.
            Call Set_SubjectCode()

            ' Any user level other than "admin", compared case-insensitively, exits without a
            ' message.
            If strctMySubject.sUserLevel.ToLower <> "admin" Then
                Application.Exit()
                End
            End If

            ' Must run before SetYear_Of_Enabled and InitTable, which read pv_sLogFileName and
            ' pv_sWorkDir.
            Call SetPath()

            ' False when no year is enabled. The pv_strctEnabled flags read by InitTable, ChkYear
            ' and Get_AllDataUpdateMDB are in use from here on.
            If SetYear_Of_Enabled() = False Then
                Me.Cursor = Cursors.Default
                If Not pv_bSilentMode Then
                    MessageBox.Show("問題データがハードディスクにコピーされていませんので、アップデートできません。" _
                    , pb_csMsgTitle_01, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                bFinished = True
                Me.Close()
                Exit Sub
            End If

            Call SetDataGrid()        'データグリッドの設定

            ' Both conditions must hold to abort, so a nonzero pb_nWebUpdateInfo lets an
            ' unregistered user continue.
            If IsUserRegistDone() = False AndAlso pb_nWebUpdateInfo = 0 Then
                Me.Cursor = Cursors.Default
                If Not pv_bSilentMode Then
                    MessageBox.Show(pv_csMsg_03, pb_csMsgTitle_01, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                bFinished = True
                Me.Close()
                Exit Sub
            End If

            Me.Cursor = Cursors.Default
            If Not pv_bSilentMode Then
                MessageBox.Show(pv_csMsg_01, pb_csMsgTitle_02, _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Me.Cursor = Cursors.WaitCursor

            'プロキシーサーバー設定
            If pb_bUseProxy Then
                Try
                    Dim uriProxy As New Uri("http://" & pb_sProxyURL & ":" & pb_sProxyPort)
                    ' Sets the process-wide default proxy, so the shared WebClient uses it for
                    ' every later download.
                    System.Net.GlobalProxySelection.Select = New System.Net.WebProxy(uriProxy)
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    If Not pv_bSilentMode Then
                        MessageBox.Show("プロキシサーバーが正しく指定されていません。", pb_csMsgTitle_01, _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    btnClose.Enabled = True
                    If pv_bSilentMode Then
                        bFinished = True
                        Me.Close()
                    End If
                    Exit Sub
                End Try
            End If

            ' Hyphens are removed from both sides, so the same key matches with or without
            ' separators. Test mode is offered only interactively.
            If Replace(strctMySubject.sSerialKey, "-", "") = Replace("<TEST_SERIAL_KEY>", "-", "") Then
                If Not pv_bSilentMode Then
                    '公式Update処理を行う場合に本番かテストかを確認する（本番は残しておく）
                    If DialogResult.Yes = MessageBox.Show("テスト環境を使用しますか？", _
                            "テスト環境使用の確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                        pv_bIsTestMode = True
                        Me.Text = Me.Text & "（テスト環境）"

                    End If
                End If
            End If

            ' Returns "" on success or an error message. In both cases the buttons it touched are
            ' reset just below.
            Dim sRc As String = InitTable()  'テーブル初期化
            If sRc <> "" Then
                Me.Cursor = Cursors.Default
                ' Network failures are shown even in silent mode; other errors only when
                ' interactive. The silent path then closes the form.
                If MSG_ERRUPDATEWEBSITE = sRc Or Not pv_bSilentMode Then
                    MessageBox.Show(sRc, pb_csMsgTitle_01, _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                btnClose.Enabled = True
                If pv_bSilentMode Then
                    bFinished = True
                    Me.Close()
                End If
                Exit Sub
            End If

            btnDownLoad.Enabled = True
            btnStop.Enabled = True
            btnClose.Enabled = True
            btnHistory.Enabled = True
            ' Both branches end up disabling download when no row is visible. A positive list
            ' count can still produce an empty grid, because only checked rows with priority 1 to
            ' 4 are added to it.
            If pv_iWebUpdateNum > 0 Then
                If GetMaxRow(dgWebUpdate) = 0 Then
                    btnDownLoad.Enabled = False
                    btnStop.Enabled = False
                    dgWebUpdate.Enabled = False
                    If Not pv_bSilentMode Then
                        MessageBox.Show("現在、ダウンロードできるファイルはありません" _
                        , pb_csMsgTitle_02, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    btnDownLoad.Enabled = True
                    btnStop.Enabled = False
                End If
            Else
                btnDownLoad.Enabled = False
                btnStop.Enabled = False
                dgWebUpdate.Enabled = False
                If Not pv_bSilentMode Then
                    MessageBox.Show("現在、ダウンロードできるファイルはありません" _
                    , pb_csMsgTitle_02, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            ' The list database has already been copied into memory. It must be gone before a
            ' download, because MoveDocumentFiles would otherwise treat it as an index database
            ' and merge it.
            Call DelWebUpdateDB()    'WebUpdate.mdbファイルの削除

            ProgressBar1.Value = 0

            Me.Cursor = Cursors.Default
            ' In silent mode with nothing to download, the form closes without showing the alert.
            If btnDownLoad.Enabled = False And pv_bSilentMode Then
                bFinished = True
                Me.Close()
                Exit Sub
            End If

            Dim frmAlert As Form
            frmAlert = New frmUpdateAlert

            ' The alert dialog is modal. Its result reaches this code only through pb_bNoAlert and
            ' pb_bAutoUpdate.
            If pv_bSilentMode Then
                frmAlert.ShowDialog()
                ' Records mode 3 when the alert reports pb_bNoAlert. Errors here are ignored.
                If pb_bNoAlert Then
                    Try
                        RecordWebUpdateMode(3)
                    Catch ex As Exception
                        'ここは無処理
                    End Try
                End If
                ' With auto update, any code other than "001" shrinks the form to a message and
                ' progress display, runs the download unattended and closes. With "001" the full
                ' form stays open. Without auto update, silent mode closes at once.
                If pb_bAutoUpdate Then
                    If Not ("001" = pv_sUpdateFile.Substring(0, 3)) Then
                        dgWebUpdate.Visible = False
                        With Me
                            .MaximizeBox = False
                            .MinimizeBox = False
                            .FormBorderStyle = FormBorderStyle.FixedDialog
                            ' Width is the progress bar width plus the button width plus twice the
                            ' bar height; height is three button heights. For example, a 300-wide,
                            ' 23-high bar and a 75-wide button give a width of 421.
                            .Width = ProgressBar1.Width + btnDownLoad.Width + ProgressBar1.Height * 2
                            .Height = btnDownLoad.Height * 3
                            ' Centres the form on the primary screen using half the screen size
                            ' minus half the form size.
                            .Location = New Point(Screen.PrimaryScreen.Bounds.Size.Width / 2 - .Width / 2, _
                                Screen.PrimaryScreen.Bounds.Size.Height / 2 - .Height / 2)
                        End With
                        PanelCtrl.BorderStyle = BorderStyle.None
                        lblMessage.Dock = DockStyle.Fill
                        lblMessage.Visible = True
                        btnHistory.Visible = False
                        btnDownLoad.Visible = True
                        btnStop.Visible = False
                        btnClose.Visible = False

                        Me.Show()
                        ' Runs the download click handler synchronously. Its own completion and
                        ' error message boxes still appear in this mode.
                        btnDownLoad.PerformClick()

                        bFinished = True
                        Me.Close()
                        Exit Sub
                    End If
                Else
                    bFinished = True
                    Me.Close()
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            ' Any unexpected error leaves only Close enabled, so the user can do nothing but exit.
            MsgBox(Err.Number & ":" & Err.Description)
            btnDownLoad.Enabled = False
            btnStop.Enabled = False
            btnClose.Enabled = True
            btnHistory.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Turns the bare log file name into a full path and makes sure the work directory exists.
    ''' Errors are only shown, so later file access fails if this step did.
    ''' </summary>
    Private Sub SetPath()
        Try
            ' Prefixes the existing value, which is why this line must run only once per form.
            pv_sLogFileName = strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & pv_sLogFileName
            pv_sWorkDir = strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & "Update\"
            If Not Directory.Exists(pv_sWorkDir) Then
                Directory.CreateDirectory(pv_sWorkDir)
            End If
        Catch ex As Exception
            MsgBox(Err.Number & ":" & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the download list for the current year. It downloads the list database, reads it,
    ''' reads the log, sets the check flags and binds the grid. It returns "" on success, or the
    ''' first error text. When the current year is not enabled, only the log is read and the list
    ''' count stays 0.
    ''' </summary>
    Private Function InitTable() As String
        Dim bEnable As Boolean
        Dim sWork As String
        Dim lNendo As Integer

        Try

            pv_iWebUpdateNum = 0

            lNendo = pv_clNendo
            ' lNendo is always pv_clNendo here, so only the current-year case is reached. The
            ' other cases keep the mapping for other years.
            Select Case lNendo
                Case 2010
                    bEnable = pv_strctEnabled.b2010
                Case 2009
                    bEnable = pv_strctEnabled.b2009
                Case 2008
                    bEnable = pv_strctEnabled.b2008
                Case 2007
                    bEnable = pv_strctEnabled.b2007
                Case 2006
                    bEnable = pv_strctEnabled.b2006
                Case 2005
                    bEnable = pv_strctEnabled.b2005
                Case 2004
                    bEnable = pv_strctEnabled.b2004
                Case Else
                    bEnable = False
            End Select

            '現年度更新データ（年度なし

            If bEnable Then
                ' A download failure returns MSG_ERRUPDATEWEBSITE without reading anything,
                ' leaving pv_iWebUpdateNum at 0.
                sWork = Get_UpdateMdb(lNendo)
                If sWork <> "" Then
                    btnClose.Enabled = True                       'Closeボタンを有効にする
                    btnHistory.Enabled = True
                    Return sWork
                End If

                '常にdwonLoad
                sWork = Get_AllDataUpdateMDB(lNendo)
                ' A read failure returns its error text at once, skipping the log read and the
                ' flag setting.
                If sWork <> "" Then
                    btnClose.Enabled = True                       'Closeボタンを有効にする
                    btnHistory.Enabled = True
                    Return sWork
                End If
            End If

            'UpdateLog.mdbの読み込み
            sWork = Get_AllDataLogMDB(0)
            ' Log errors are rethrown so that the Catch below returns them as this function's
            ' result.
            If sWork <> "" Then
                btnClose.Enabled = True     'Closeボタンを有効にする
                Throw New Exception(sWork)
            End If

            ' Both flag passes run before the display, so DspEnableUpdateData only has to add
            ' flagged rows. Order between them does not matter, because each only sets flags to
            ' True.
            If pv_iWebUpdateNum > 0 Then
                Call SetFlg_ForUpdate() 'チェックフラグをセット(UpdateLog.mdbにデータがある場合、そのデータより新しいもの）
                Call SetFlg_ForAdd()    'チェックフラグをセット(UpdateLog.mdbにないデータで、できる年度）
                Call DspEnableUpdateData()    'チェックフラグをセットしたデータを表示
            End If

            Return sWork

        Catch ex As Exception
            ' Every failure is reported as a message string, never as an exception, so callers
            ' only compare the result with "".
            sWork = ex.Message
            Return sWork
        End Try

    End Function

    ''' <summary>
    ''' Configures the grid once: one table style mapped to pv_csDT_WebUpdate, with one read-only
    ''' column per entry in pv_sTbl1MappingName. DspEnableUpdateData must later bind a table of that
    ''' name with columns of the same names.
    ''' </summary>
    Private Sub SetDataGrid()
        Dim iCol As Integer
        Dim mColumnStyles() As DataGridColumnStyle
        ' Widths line up with pv_sTbl1MappingName. The URL column (6) and the serial column (7)
        ' are 0 wide, which hides them while keeping their values for the download loop.
        Dim iColWidth() As Integer = _
            New Integer() {45, 35, 40, 40, 120, 200, 0, 0, 70}
        Dim tsMain As DataGridTableStyle

        '' DataGridのプロパティ設定
        ' キャプションを非表示
        dgWebUpdate.CaptionVisible = False

        ' 行ヘッダの非表示
        dgWebUpdate.RowHeadersVisible = False
        ' Has no visible effect while RowHeadersVisible is False; it applies only if the headers
        ' are switched on.
        dgWebUpdate.RowHeaderWidth = 20

        ' DataGridTableStyleオブジェクトを作成
        tsMain = New DataGridTableStyle

        ' Must equal the table name bound in DspEnableUpdateData, otherwise the grid falls back to
        ' default columns.
        tsMain.MappingName = pv_csDT_WebUpdate            ' テーブル名をセット

        tsMain.SelectionBackColor = Color.LightGray   ' 選択色をセット（LightGray：薄い灰色）
        tsMain.SelectionForeColor = Color.Black       ' 選択文字色をセット
        ' Sorting is off because the download loop walks rows by index and relies on the
        ' newest-first order from the query.
        tsMain.AllowSorting = False

        ' TableStyleをDataGridに追加
        dgWebUpdate.TableStyles.Add(tsMain)

        '  DataGridColumnStyleオブジェクト配列を宣言
        ReDim mColumnStyles(UBound(pv_sTbl1MappingName))

        Dim ic As DataGridColumnStyle
        ' Column 1 is the check column and gets a bool style; all others are text. Every column is
        ' read-only, so checks only change through dgWebUpdate_MouseUp.
        For iCol = 0 To UBound(pv_sTbl1MappingName)

            ' カラムスタイルのインスタンス化
            If iCol = 1 Then
                ic = New System.Windows.Forms.DataGridBoolColumn
                ic.ReadOnly = True
            Else
                ic = New System.Windows.Forms.DataGridTextBoxColumn
                ic.ReadOnly = True
            End If

            mColumnStyles(iCol) = ic

            ' 特定のコラムの配置を設定する
            If iCol = 0 Or iCol = 3 Then
                mColumnStyles(iCol).Alignment = HorizontalAlignment.Center    'データの配置位置 （中央寄せ）
            ElseIf iCol = 2 Then
                mColumnStyles(iCol).Alignment = HorizontalAlignment.Right    'データの配置位置 （右寄せ）
            End If

            ' コラムスタイルのマップ
            mColumnStyles(iCol).MappingName = pv_sTbl1MappingName(iCol)     '項目名をセット
            mColumnStyles(iCol).HeaderText = pv_sTbl1MappingName(iCol)

            'コラムサイズをセット
            mColumnStyles(iCol).Width = iColWidth(iCol)
            ' Shows a blank instead of the default null text for empty cells.
            mColumnStyles(iCol).NullText = " "

            ' ColumnStyleを追加
            tsMain.GridColumnStyles.Add(mColumnStyles(iCol))

        Next

    End Sub

    ''' <summary>
    ''' Sets the close gate before closing so that frmWebUpdate_Closing accepts the close.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        bFinished = True

        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes bFlg into the check column (index 1) of every row of the bound table. Errors are
    ''' shown and the remaining rows stay unchanged.
    ''' </summary>
    Private Sub SetAllCheck(ByVal bFlg As Boolean)
        Dim iCount As Integer
        Dim iMaxRow As Integer
        ' Assumes the grid is bound to a DataSet. Without a binding the cast or the table lookup
        ' fails before the Try block.
        Dim DataSet1 As DataSet = DirectCast(dgWebUpdate.DataSource, DataSet)
        Dim dt As DataTable = DataSet1.Tables(dgWebUpdate.DataMember)

        Try
            iMaxRow = GetMaxRow(dgWebUpdate)

            For iCount = 0 To iMaxRow - 1
                dt.Rows(iCount).Item(1) = bFlg
            Next
        Catch ex As Exception
            MsgBox(Err.Number & ":" & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Row count of the table bound to the grid. The DataSource must be a DataSet and DataMember
    ''' its table name. On a failure inside the Try block the message is shown and 0 is returned.
    ''' </summary>
    Private Function GetMaxRow(ByRef DataGrid As DataGrid) As Integer
        Dim DataSet1 As DataSet = DirectCast(DataGrid.DataSource, DataSet)
        Dim dt As DataTable = DataSet1.Tables(DataGrid.DataMember)
        Dim iMaxRow As Integer

        Try
            iMaxRow = dt.Rows.Count
        Catch ex As Exception
            MessageBox.Show("(GetMaxRow)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

        Return iMaxRow

    End Function

    ''' <summary>
    ''' Downloads the update list database for a year into the work directory. It returns "" on
    ''' success or MSG_ERRUPDATEWEBSITE on any failure, including a failed delete of the old copy.
    ''' </summary>
    Private Function Get_UpdateMdb(Optional ByVal lNendo As Integer = pv_clNendo) As String
        'Webアップデート用mdBをdownload（現年度）

        Dim sRc As String = ""
        Dim sWork As String

        Try
            sRc = ""

            Try
                If lNendo = pv_clNendo Then
                    ' Current year: the fixed current-year address, with a path segment swapped
                    ' for "/Test/" in test mode, followed by the list file name.
                    sWork = IIf(pv_bIsTestMode, Replace(pv_csURL_UpdMdb2010, "/1zb7OeAj/", "/Test/"), _
                        pv_csURL_UpdMdb2010) & pv_csWebUpdateFileName

                ElseIf lNendo = 2004 Then
                    sWork = IIf(pv_bIsTestMode, Replace(pv_csURL_UpdMdb2004, "/Update/", "/Test/"), _
                        pv_csURL_UpdMdb2004) & pv_csWebUpdateFileName
                Else
                    ' Other years: in test mode /Update/ is swapped for /Test/ first, then "####"
                    ' is replaced with the year. For example, 2008 produces .../Xam2008/Update/...
                    ' in normal mode.
                    sWork = Replace(IIf(pv_bIsTestMode, Replace(pv_csURL_UpdMdb, "/Update/", "/Test/"), _
                        pv_csURL_UpdMdb), "####", CStr(lNendo)) & pv_csWebUpdateFileName

                End If

                ' The old copy is removed first. File.Delete does not fail when the file is
                ' missing, only when it is locked or access is denied.
                System.IO.File.Delete(pv_sWorkDir & pv_csWebUpdateFileName)
                webClient.DownloadFile(sWork, pv_sWorkDir & pv_csWebUpdateFileName)

            Catch ex As Exception
                sRc = MSG_ERRUPDATEWEBSITE
            End Try

        Catch ex As Exception
            sRc = "(Get_UpdateMdb)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description
        End Try
        Return sRc

    End Function

    ''' <summary>
    ''' Reads the list database into strctWebUpdate and sets pv_iWebUpdateNum. The query always
    ''' includes Year 0 plus every enabled year, and the rows come back newest date first. Returns
    ''' "" or an error text.
    ''' </summary>
    Private Function Get_AllDataUpdateMDB(Optional ByVal lNendo As Integer = pv_clNendo) As String
        Dim sSQL As String = ""
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim ds As New DataSet(pv_csDS_WebUpdate)
        Dim da As OleDbDataAdapter
        Dim dtData As DataTable
        Dim dr As DataRow
        Dim iD As Integer
        Dim iRowMax As Integer
        Dim iOffset As Integer
        Dim sWork As String = ""

        Try
            ' The Priority column exists only in list databases after 2005; older ones are read
            ' without it, and every row gets priority 1.
            If 2005 < lNendo Then
                sSQL = "SELECT ID,Date,Year,Path,FileName,Text,Priority"
            Else
                sSQL = "SELECT ID,Date,Year,Path,FileName,Text"
            End If
            sSQL = sSQL & " FROM WebUpdate"
            ' Year 0 is always part of the IN list, so rows not tied to a year are fetched
            ' whatever years are enabled.
            sSQL = sSQL & " WHERE Year IN(0"

            If pv_strctEnabled.b2010 Then sSQL = sSQL & ",2010"
            If pv_strctEnabled.b2009 Then sSQL = sSQL & ",2009"
            If pv_strctEnabled.b2008 Then sSQL = sSQL & ",2008"
            If pv_strctEnabled.b2007 Then sSQL = sSQL & ",2007"
            If pv_strctEnabled.b2006 Then sSQL = sSQL & ",2006"
            If pv_strctEnabled.b2005 Then sSQL = sSQL & ",2005"
            If pv_strctEnabled.b2004 Then sSQL = sSQL & ",2004"
            If pv_strctEnabled.b2003 Then sSQL = sSQL & ",2003"
            If pv_strctEnabled.b2002 Then sSQL = sSQL & ",2002"
            If pv_strctEnabled.b2001 Then sSQL = sSQL & ",2001"
            If pv_strctEnabled.b2000 Then sSQL = sSQL & ",2000"

            sSQL = sSQL & ")"

            Try
                ' Reads the code's first three characters. For example, with 2010 and 2009 enabled
                ' and code "100..." the query becomes "... WHERE Year IN(0,2010,2009) AND
                ' 7<LEN(TRIM(Path)) ORDER BY Date DESC, Year, ID". A "" code throws inside this
                ' Try, which leaves the query unfiltered.
                Select Case pv_sUpdateFile.Substring(0, 3)
                    Case "100"
                        ' "100" keeps only rows whose trimmed Path is longer than 7 characters,
                        ' dropping rows with no real download location.
                        sSQL = sSQL & " AND 7<LEN(TRIM(Path))"

                    Case "010"
                        ' "010" always keeps .mdb files. Each later digit adds one extension,
                        ' matched case-insensitively through the bracketed letter sets.
                        sSQL = sSQL & " AND (FileName LIKE '%.[mM][dD][bB]'"
                        ' CBool of the digit string gives False for "0" and True for "1". For
                        ' "01011100", digits 3 to 5 are "1", so .doc, .jtd and .pdf are added, and
                        ' digits 6 and 7 are "0", so no .txt files.
                        If CBool(pv_sUpdateFile.Substring(3, 1)) Then
                            sSQL = sSQL & " OR FileName LIKE '%.[dD][oO][cC]'"
                        End If
                        If CBool(pv_sUpdateFile.Substring(4, 1)) Then
                            sSQL = sSQL & " OR FileName LIKE '%.[jJ][tT][dD]'"
                        End If
                        If CBool(pv_sUpdateFile.Substring(5, 1)) Then
                            sSQL = sSQL & " OR FileName LIKE '%.[pP][dD][fF]'"
                        End If
                        If CBool(pv_sUpdateFile.Substring(6, 1)) Then
                            ' Digit 6 selects .txt files whose name ends in 1 to 9 just before the
                            ' extension; digit 7 selects those ending in 0.
                            sSQL = sSQL & " OR FileName LIKE '%[123456789].[tT][xX][tT]'"
                        End If
                        If CBool(pv_sUpdateFile.Substring(7, 1)) Then
                            sSQL = sSQL & " OR FileName LIKE '%0.[tT][xX][tT]'"
                        End If
                        sSQL = sSQL & ")"

                    ' "001" adds no filter; elsewhere this code selects the full-form path of
                    ' silent auto update.
                    Case "001"

                End Select
            Catch ex As Exception
                'ここは無処理
            End Try

            ' For years other than the current one, .mdb and .exe files and rows without a real
            ' path are excluded.
            If lNendo <> pv_clNendo Then
                sSQL = sSQL & " AND FileName NOT LIKE '%.[mM][dD][bB]'"
                sSQL = sSQL & " AND FileName NOT LIKE '%.[eE][xX][eE]'"
                sSQL = sSQL & " AND 7<LEN(TRIM(Path))"
            End If
            ' Newest first. SetFlg_ForUpdate relies on this so that, within a run of equal names,
            ' the first row it meets is the newest.
            sSQL = sSQL & " ORDER BY Date DESC, Year, ID"

            ' Jet provider with no password: the list database is opened from the work directory.
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pv_sWorkDir & pv_csWebUpdateFileName & ";Persist Security Info=False"
            da = New OleDbDataAdapter(sSQL, cn)

            da.Fill(ds, pv_csDT_WebUpdate)

            dtData = ds.Tables(pv_csDT_WebUpdate)
            iRowMax = dtData.Rows.Count
            ' Set before the array is filled. When there are no rows, the array keeps its previous
            ' contents and callers rely on this count instead.
            pv_iWebUpdateNum = iRowMax

            If iRowMax > 0 Then
                iOffset = 0
                ' Re-sized to exactly the row count. iOffset stays 0, so array index equals row
                ' index.
                ReDim strctWebUpdate(iRowMax - 1)
                For iD = 0 To iRowMax - 1
                    dr = dtData.Rows.Item(iD)
                    strctWebUpdate(iOffset + iD).iID = dr.Item(0)
                    strctWebUpdate(iOffset + iD).dDate = dr.Item(1)
                    strctWebUpdate(iOffset + iD).iYear = dr.Item(2)
                    strctWebUpdate(iOffset + iD).sPath = dr.Item(3)
                    strctWebUpdate(iOffset + iD).sFileName = dr.Item(4)
                    strctWebUpdate(iOffset + iD).sText = dr.Item(5)
                    strctWebUpdate(iOffset + iD).bFlg = False
                    '2005でPriorityを追加してテーブル構造が異なった分の対応
                    If 2005 < lNendo Then
                        strctWebUpdate(iOffset + iD).iPriority = dr.Item(6)
                    Else
                        ' Older list databases have no priority, so 1 is used, which keeps those
                        ' rows inside DspEnableUpdateData's 1 to 4 range.
                        strctWebUpdate(iOffset + iD).iPriority = 1
                    End If
                Next iD
            End If

            cn.Close()

        Catch ex As Exception
            sWork = "(Get_AllDataUpdateMDB)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description
        End Try
        Return sWork

    End Function

    ''' <summary>
    ''' Reads the update log into strctUpdateLog and sets pv_iUpdatelogNum. With no rows the array
    ''' becomes Nothing, which btnHistory_Click tests. Returns "" or an error text.
    ''' </summary>
    Private Function Get_AllDataLogMDB(ByVal iOrder As Integer) As String
        Dim sSQL As String = ""
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim ds As New DataSet(pv_csDS_UpdateLog)
        Dim da As OleDbDataAdapter
        Dim dtData As DataTable
        Dim dr As DataRow
        Dim i As Integer
        Dim iRowMax As Integer
        Dim sWork As String = ""

        Try
            sSQL = "SELECT ID,Date,FileName,UpdDate,Text,Priority"
            sSQL = sSQL & " FROM WebUpdateLog"
            ' Order 0 groups rows by file name with the newest log date first, so
            ' SetFlg_ForUpdate's first match for a file is its latest logged version.
            If iOrder = 0 Then
                sSQL = sSQL & " ORDER BY FileName,Date DESC"
            Else
                ' Any other order sorts by the first ten characters of UpdDate, newest first, then
                ' ID, for the history form.
                sSQL = sSQL & " ORDER BY LEFT(UpdDate,10) Desc,ID"
            End If

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pv_sLogFileName & ";Persist Security Info=False"
            da = New OleDbDataAdapter(sSQL, cn)

            da.Fill(ds, pv_csDT_UpdateLog)

            dtData = ds.Tables(pv_csDT_UpdateLog)
            iRowMax = dtData.Rows.Count
            ' Only updated when Fill succeeds. After a failure the count and the array keep their
            ' previous values.
            pv_iUpdatelogNum = iRowMax
            If iRowMax > 0 Then
                ReDim strctUpdateLog(iRowMax - 1)
                For i = 0 To iRowMax - 1
                    dr = dtData.Rows.Item(i)
                    strctUpdateLog(i).iID = dr.Item(0)
                    strctUpdateLog(i).dDate = dr.Item(1)
                    strctUpdateLog(i).sFileName = dr.Item(2)
                    strctUpdateLog(i).dUpdDate = dr.Item(3)
                    strctUpdateLog(i).sText = dr.Item(4)
                    strctUpdateLog(i).iPriority = dr.Item(5)
                Next

            Else
                ' Nothing rather than an empty array, so IsNothing tells "no log" apart.
                strctUpdateLog = Nothing
            End If

            cn.Close()

        Catch ex As Exception
            sWork = "(Get_AllDataLogMDB)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description
        End Try
        Return sWork

    End Function

    ''' <summary>
    ''' Checks list rows whose file is in the log with an older date. The log must have been loaded
    ''' in order 0. Rows named "-" are always checked. For a file already checked and dated later
    ''' than its latest log entry, a row is checked only when ChkYear allows its year.
    ''' </summary>
    Private Sub SetFlg_ForUpdate()
        Dim iCount As Integer     'カレントdataIndex
        Dim iC As Integer
        Dim sFileNameOld As String = ""

        'Updatelog.MDBにデータがある場合に、入っているデータに比べて新しいデータの場合
        'に項目をチェックする

        Try
            ' Without log rows this pass does nothing. Unlogged files are handled by
            ' SetFlg_ForAdd.
            If pv_iUpdatelogNum = 0 Then
                Exit Sub
            End If

            ' sFileNameOld holds the previous file name, so only the first row of a run of
            ' consecutive rows with the same lowercase name is compared.
            For iCount = 0 To UBound(strctWebUpdate)
                'ＤＢ再構築の指定フラグが立っている
                If "-" = Trim(strctWebUpdate(iCount).sFileName) Then
                    ' A "-" name carries no file and marks a rebuild-only entry, so it is checked
                    ' without consulting the log.
                    strctWebUpdate(iCount).bFlg = True

                ElseIf sFileNameOld <> strctWebUpdate(iCount).sFileName.ToLower Then
                    'ファイルがUpdateLog.mdbにあり、そのファイルのUpdatelog.mdbレコードより新しいものはチェックを付ける
                    For iC = 0 To UBound(strctUpdateLog)
                        'Update.logのファイル名とWebUpdate.MDBのファイル名が同じ場合
                        If strctWebUpdate(iCount).sFileName.ToLower = strctUpdateLog(iC).sFileName.ToLower Then
                            '更新データがUpdate.logに記録されているデータより古いか等しい場合（チェックを付けない）
                            If strctWebUpdate(iCount).dDate <= strctUpdateLog(iC).dDate Then
                                ' Equal or older than the latest logged copy: left unchecked. The
                                ' loop stops at the first match, which under order 0 is the newest
                                ' log row for that name.
                                Exit For
                            Else
                                ' Newer than the log, but checked only when its year is enabled.
                                ' ChkYear returns False for year 0, so year-independent rows are
                                ' never checked here.
                                If ChkYear(strctWebUpdate(iCount).iYear) Then
                                    strctWebUpdate(iCount).bFlg = True  '更新データの方が新しい（チェックを付ける）
                                End If
                                Exit For
                            End If
                        End If
                    Next
                    ' Set only after a real comparison, so a later "-" row does not change which
                    ' name counts as previous.
                    sFileNameOld = strctWebUpdate(iCount).sFileName.ToLower
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("(SetFlg_ForUpdate)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

    End Sub

    ''' <summary>
    ''' Checks list rows whose file name never appears in the log, provided their year is enabled.
    ''' Rows named "-" are always checked. The comparison is case-insensitive and uses the same
    ''' previous-name skip as SetFlg_ForUpdate.
    ''' </summary>
    Private Sub SetFlg_ForAdd()
        Dim bAddFlg As Boolean
        Dim iCount As Integer     'カレントdataIndex
        Dim iC As Integer
        Dim sFileNameOld As String = ""

        'ファイルがUpdateLog.mdbにない場合にはチェックを付ける
        Try
            For iCount = 0 To UBound(strctWebUpdate)
                'ＤＢ再構築の指定フラグが立っている
                If "-" = Trim(strctWebUpdate(iCount).sFileName) Then
                    ' Same rule as in SetFlg_ForUpdate: rebuild-only rows are always checked.
                    strctWebUpdate(iCount).bFlg = True

                ElseIf sFileNameOld <> strctWebUpdate(iCount).sFileName.ToLower Then
                    'UpdateLog.mdbにデータがある
                    bAddFlg = False
                    ' bAddFlg marks "already in the log". With an empty log every name counts as
                    ' new.
                    If pv_iUpdatelogNum > 0 Then
                        For iC = 0 To UBound(strctUpdateLog)
                            If strctWebUpdate(iCount).sFileName.ToLower = strctUpdateLog(iC).sFileName.ToLower Then
                                bAddFlg = True
                                Exit For
                            End If
                        Next
                    End If

                    'UpdateLog.MDBにデータがない
                    If bAddFlg = False Then
                        ' ChkYear(0) is False, so a new year-independent file is still left
                        ' unchecked.
                        If ChkYear(strctWebUpdate(iCount).iYear) Then
                            strctWebUpdate(iCount).bFlg = True
                        End If
                    End If
                    ' Remembered so that an immediately following row with the same name is
                    ' skipped.
                    sFileNameOld = strctWebUpdate(iCount).sFileName.ToLower
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("(SetFlg_ForAdd)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the enabled flag for years 2000 to 2010. Every other year, including 0, falls
    ''' through the Select and returns False.
    ''' </summary>
    Private Function ChkYear(ByVal iYear As Integer) As Boolean
        Dim bRc As Boolean = False

        Select Case iYear
            Case 2010
                bRc = pv_strctEnabled.b2010
            Case 2009
                bRc = pv_strctEnabled.b2009
            Case 2008
                bRc = pv_strctEnabled.b2008
            Case 2007
                bRc = pv_strctEnabled.b2007
            Case 2006
                bRc = pv_strctEnabled.b2006
            Case 2005
                bRc = pv_strctEnabled.b2005
            Case 2004
                bRc = pv_strctEnabled.b2004
            Case 2003
                bRc = pv_strctEnabled.b2003
            Case 2002
                bRc = pv_strctEnabled.b2002
            Case 2001
                bRc = pv_strctEnabled.b2001
            Case 2000
                bRc = pv_strctEnabled.b2000
        End Select
        Return bRc
    End Function

    ''' <summary>
    ''' Builds a fresh DataSet for the grid from strctWebUpdate. Only flagged rows with priority 1
    ''' to 4 are added. Rows whose ID is in NoLoad are shown unchecked, and the column names come
    ''' from pv_sTbl1MappingName so they match SetDataGrid's styles.
    ''' </summary>
    Private Sub DspEnableUpdateData()
        Dim DataSet1 As New DataSet(pv_csDS_WebUpdate)
        Dim dt As DataTable
        Dim i As Integer

        Try
            ' Must run first: it fills pv_iUnLoadID, which Load_or_UnLoad reads in the loop below.
            Call SetUnLoad()    'UnLoadテーブルにデータがある場合

            'テーブルオブジェクトを作成し、テーブル名をセット
            dt = DataSet1.Tables.Add(pv_csDT_WebUpdate)

            'テーブルの項目名をセット（フィールド名でなく項目名・他のMAPPINGNAME同様注意のこと）
            dt.Columns.Add(pv_sTbl1MappingName(0), Type.GetType("System.String"))
            ' Column 1 is Boolean so that the grid's bool style can show and toggle it.
            dt.Columns.Add(pv_sTbl1MappingName(1), Type.GetType("System.Boolean"))
            dt.Columns.Add(pv_sTbl1MappingName(2), Type.GetType("System.String"))
            dt.Columns.Add(pv_sTbl1MappingName(3), Type.GetType("System.String"))
            dt.Columns.Add(pv_sTbl1MappingName(4), Type.GetType("System.String"))
            dt.Columns.Add(pv_sTbl1MappingName(5), Type.GetType("System.String"))
            dt.Columns.Add(pv_sTbl1MappingName(6), Type.GetType("System.String"))
            dt.Columns.Add(pv_sTbl1MappingName(7), Type.GetType("System.String"))
            dt.Columns.Add(pv_sTbl1MappingName(8), Type.GetType("System.String"))

            ' Walks the whole array, so the caller must have checked pv_iWebUpdateNum to be sure
            ' the array holds the current query's rows.
            For i = 0 To UBound(strctWebUpdate)
                If strctWebUpdate(i).bFlg Then
                    ' A row left unchecked last time stays listed but unchecked, so the user's
                    ' previous choice carries over.
                    If Load_or_UnLoad(strctWebUpdate(i).iID) = False Then
                        strctWebUpdate(i).bFlg = False
                    End If

                    ' Priority selects the label. For example, priority 2 shows
                    ' pb_sPriorityText(1); rows outside 1 to 4 are not shown at all.
                    If 1 <= strctWebUpdate(i).iPriority And strctWebUpdate(i).iPriority <= 4 Then
                        ' The ID fills both "No." (2) and the hidden serial (7); the download loop
                        ' reads column 7. The path goes to hidden column 6, and the date is
                        ' formatted yyyy/MM/dd for column 8.
                        dt.Rows.Add(New Object() {pb_sPriorityText(strctWebUpdate(i).iPriority - 1), _
                            strctWebUpdate(i).bFlg, _
                            strctWebUpdate(i).iID, _
                            strctWebUpdate(i).iYear, _
                            strctWebUpdate(i).sFileName, _
                            strctWebUpdate(i).sText, _
                            strctWebUpdate(i).sPath, _
                            strctWebUpdate(i).iID, _
                            Format(strctWebUpdate(i).dDate, "yyyy/MM/dd")})
                    End If
                End If

            Next i

            ' Binding replaces the grid's previous data. The DataMember must be pv_csDT_WebUpdate
            ' for the table style to apply.
            dgWebUpdate.SetDataBinding(DataSet1, pv_csDT_WebUpdate)

        Catch ex As Exception
            MessageBox.Show("(DspEnableUpdateData)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

    End Sub

    ''' <summary>
    ''' Sorts the array in place by ascending iID. Each position is compared with every later one
    ''' and swapped when larger. For example, IDs 5,2,9,1 become 1,2,5,9 after n(n-1)/2 comparisons.
    ''' </summary>
    Private Sub SortWebUpdate(ByRef strctData() As WEB_UPDATE)
        Dim iMax As Integer
        Dim iCnt_M As Integer
        Dim iCnt_S As Integer
        Dim strWork As WEB_UPDATE

        Try
            iMax = UBound(strctData)
            'ソート
            For iCnt_M = 0 To iMax - 1
                ' Compares only from the current position onward, so after each outer pass the
                ' smallest remaining ID sits at iCnt_M.
                For iCnt_S = iCnt_M + 1 To iMax
                    If strctData(iCnt_M).iID > strctData(iCnt_S).iID Then
                        strWork = strctData(iCnt_M)
                        strctData(iCnt_M) = strctData(iCnt_S)
                        strctData(iCnt_S) = strWork
                    End If
                Next iCnt_S
            Next iCnt_M

        Catch ex As Exception
            MessageBox.Show("(SortWebUpdate)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

    End Sub

    ''' <summary>
    ''' Moves focus to a dummy control and pumps messages so that no visible control keeps focus or
    ''' a selection highlight.
    ''' </summary>
    Private Sub DelFocus()
        txtDummy.Focus()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Downloads every checked row, oldest first. It first requires at least one checked row with a
    ''' real path and replaces NoLoad with the unchecked rows' IDs. Each file is then downloaded,
    ''' moved into place and logged. At the end the list is rebuilt and the work files are cleared.
    ''' </summary>
    Private Sub btnDownLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownLoad.Click
        Dim iCnt As Integer
        Dim iCnt_D As Integer
        Dim iCount As Integer
        Dim iRow As Integer
        Dim sWork As String = ""
        Dim sSaveFile As String
        Dim stulWork As UPDATE_LOG
        Dim iC As Integer

        Try

            'カレントのセル位置を合わせ、DataSetをPickup
            Dim DataSet1 As DataSet = DirectCast(dgWebUpdate.DataSource, DataSet)
            Dim dt As DataTable = DataSet1.Tables(dgWebUpdate.DataMember)

            Call DelFocus()    'フォーカスを削除

            Me.Cursor = Cursors.WaitCursor

            ' In compact silent mode, Download is swapped for Stop in the same place; in full mode
            ' the grid is disabled so checks cannot change mid-run.
            If pv_bSilentMode Then
                If Not ("001" = pv_sUpdateFile.Substring(0, 3)) Then
                    btnDownLoad.Visible = False
                    btnStop.Visible = True
                End If
            Else
                dgWebUpdate.Enabled = False
            End If
            btnDownLoad.Enabled = False
            btnStop.Enabled = True
            btnClose.Enabled = False

            ' Row count of the bound table; it also sets the progress bar range.
            iRow = GetMaxRow(dgWebUpdate)

            ProgressBar1.Minimum = 0
            ProgressBar1.Value = 0
            ProgressBar1.Maximum = iRow

            'ダウンロードするファイルがあるかを調べる
            iCnt_D = 0
            ' Stops at the first checked row whose trimmed path is longer than 7 characters. Rows
            ' named "-" alone do not count, so a list with only rebuild entries reports nothing to
            ' download.
            For iCount = 0 To iRow - 1
                'レコードの先頭行（セル）にある情報をチェック
                If dt.Rows(iCount).Item(1) = True And _
                    7 < Trim(" " & dt.Rows(iCount).Item(6)).Length Then
                    iCnt_D = iCnt_D + 1
                    Exit For
                End If
            Next

            ' Nothing to download: every control is restored and no NoLoad change is made.
            If iCnt_D = 0 Then
                Me.Cursor = Cursors.Default
                If Not pv_bSilentMode Then
                    MessageBox.Show(pv_csMsg_04, pb_csMsgTitle_02, _
                        MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
                dgWebUpdate.Enabled = True
                btnDownLoad.Enabled = True
                btnStop.Enabled = False
                btnClose.Enabled = True
                Exit Sub
            End If

            '既存のNoLoadテーブルを消去
            sWork = DelNoLoad()
            ' NoLoad is emptied first so that it holds exactly this run's unchecked rows.
            If sWork <> "" Then
                Me.Cursor = Cursors.Default
                If Not pv_bSilentMode Then
                    MessageBox.Show(sWork)
                End If
                dgWebUpdate.Enabled = True
                btnDownLoad.Enabled = True
                btnStop.Enabled = False
                btnClose.Enabled = True
                Exit Sub
            End If

            'チェックされていないレコードをNoLoadテーブルに追加
            'Load指定しないデータのスキップ
            For iCount = 0 To iRow - 1
                'レコードの先頭行（セル）にある情報をチェック
                If dt.Rows(iCount).Item(1) <> True Then
                    ' Column 7 is the hidden ID. Any insert error other than a failed connection
                    ' is ignored inside AddNoLoad.
                    sWork = AddNoLoad(dt.Rows(iCount).Item(7))
                    If sWork <> "" Then
                        Me.Cursor = Cursors.Default
                        If Not pv_bSilentMode Then
                            MessageBox.Show(sWork)
                        End If
                        dgWebUpdate.Enabled = True
                        btnDownLoad.Enabled = True
                        btnStop.Enabled = False
                        btnClose.Enabled = True
                        Exit Sub
                    End If
                End If

            Next

            'ダウンロード処理
            iCnt = 0    'ファイル数の初期化

            ' Reset before the loop. btnStop_Click sets it, and the DoEvents call at the end of
            ' each pass lets that click be handled.
            pv_bStopFlg = False
            ' Rows are newest first, so walking backward handles older entries first. When two
            ' checked rows carry the same file, the newer one is placed last.
            For iCount = iRow - 1 To 0 Step -1
                ' Checked before each row. Files already handled stay moved and logged.
                If pv_bStopFlg Then
                    Me.Cursor = Cursors.Default
                    MessageBox.Show("アップデートを中止します。", pb_csMsgTitle_02, _
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnStop.Enabled = False
                    btnClose.Enabled = True
                    dgWebUpdate.Enabled = True
                    Exit Sub
                End If
                'チェックがオンであるレコードを操作の対象とする
                '　ただし、ダウンロード先が“-”（半角マイナス）で終わる場合は、ダウンロードせずＤＢ再構築だけを指定する

                If dt.Rows(iCount).Item(1) = True Then
                    ' Location is path, separator and file name. In test mode /Update/ in the path
                    ' becomes /Test/. A "-" name makes the location end in "-", which marks a
                    ' rebuild-only entry.
                    sSaveFile = IIf(pv_bIsTestMode, Replace(dt.Rows(iCount).Item(6), "/Update/", "/Test/"), dt.Rows(iCount).Item(6)) & _
                        IsAppendSeparator(dt.Rows(iCount).Item(6)) & dt.Rows(iCount).Item(4)

                    ' A leftover file of the same name is made writable and deleted so that the
                    ' download does not collide with it.
                    If Dir(pv_sWorkDir & dt.Rows(iCount).Item(4)) <> "" Then
                        System.IO.File.SetAttributes(pv_sWorkDir & dt.Rows(iCount).Item(4), _
                            System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(pv_sWorkDir & dt.Rows(iCount).Item(4))
                    End If
                    'XAMファイルのダウンロード
                    If Strings.Right(sSaveFile, 1) <> "-" Then
                        Try
                            ' Saves under the plain file name in the work directory.
                            ' MoveDocumentFiles later decides the destination from the extension.
                            webClient.DownloadFile(sSaveFile, pv_sWorkDir & dt.Rows(iCount).Item(4))
                        Catch ex As Exception
                            ' On failure the bar is filled and the error is thrown. The message
                            ' adds a hint to check the history when iCnt shows that earlier files
                            ' succeeded.
                            ProgressBar1.Value = ProgressBar1.Maximum
                            sWork = "アップデートに失敗しました。Xam2010がインストールされたドライブを確認してください。" & ControlChars.CrLf & ControlChars.CrLf & _
                                "エラーの詳細：" & ControlChars.CrLf & ControlChars.CrLf & _
                                "「" & dt.Rows(iCount).Item(4) & "」のダウンロードに失敗。"

                            If 0 < iCnt Then
                                sWork = sWork & ControlChars.CrLf & ControlChars.CrLf & _
                                    "アップデートに成功したファイルについては履歴を確認してください。"
                            End If
                            btnStop.Enabled = False
                            Throw New Exception(sWork)
                        End Try

                        'ダウンロードしたファイルの移動
                        sWork = MoveDocumentFiles()
                        ' Moves everything now in the work directory. A non-empty result aborts
                        ' the run, and earlier files stay in place.
                        If sWork <> "" Then
                            ProgressBar1.Value = ProgressBar1.Maximum
                            Me.Cursor = Cursors.Default
                            sWork = "アップデートに失敗しました。データフォルダを確認してください。" & ControlChars.CrLf & ControlChars.CrLf & _
                                "エラーの詳細：" & ControlChars.CrLf & ControlChars.CrLf & _
                                sWork
                            If 0 < iCnt Then
                                sWork = sWork & ControlChars.CrLf & ControlChars.CrLf & _
                                    "アップデートに成功したファイルについては履歴を確認してください。"
                            End If
                            Throw New Exception(sWork)
                        End If

                        'Updateログへの記録
                        stulWork.iID = dt.Rows(iCount).Item(7)
                        ' Column 8 holds yyyy/MM/dd text, which is wrapped in # and converted to
                        ' the Date field.
                        stulWork.dDate = "#" & dt.Rows(iCount).Item(8) & "#"
                        stulWork.sFileName = dt.Rows(iCount).Item(4)
                        stulWork.sText = dt.Rows(iCount).Item(5)
                        ' Maps the priority label back to its number. A label equal to
                        ' pb_sPriorityText(2) gives priority 3.
                        For iC = LBound(pb_sPriorityText) To UBound(pb_sPriorityText)
                            If pb_sPriorityText(iC) = dt.Rows(iCount).Item(0) Then
                                stulWork.iPriority = iC + 1
                                Exit For
                            End If
                        Next
                        ' Logged only after the file was placed, so a logged entry means a
                        ' completed move.
                        sWork = AddUpdateLog(stulWork)
                        If sWork <> "" Then
                            ProgressBar1.Value = ProgressBar1.Maximum
                            Me.Cursor = Cursors.Default
                            Throw New Exception(sWork)
                        End If

                        iCnt = iCnt + 1
                    Else
                        ' A "-" row downloads nothing and only requests the rebuild offer at
                        ' close.
                        pv_bBootRebuildDB = True
                    End If

                End If

                ' Counts processed rows from the bottom. With 5 rows the bar shows 1 after the
                ' last row and 5 after the first.
                ProgressBar1.Value = iRow - iCount
                ' Lets Stop clicks and repaints be handled between files.
                Application.DoEvents()
            Next iCount
            ProgressBar1.Value = ProgressBar1.Maximum
            Me.Cursor = Cursors.Default
            ' iCnt counts actual downloads only, so "-" rows do not appear in the total.
            If sWork = "" Then
                MessageBox.Show(iCnt & "個のファイルをダウンロードしました。", pb_csMsgTitle_02, _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("ダウンロード終了しましたが、" & sWork & ControlChars.CrLf & "のダウンロードができませんでした。", pb_csMsgTitle_01, _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            btnDownLoad.Enabled = True
            btnStop.Enabled = False
            btnClose.Enabled = True
            dgWebUpdate.Enabled = True
            ProgressBar1.Value = 0

            Me.Cursor = Cursors.WaitCursor
            'テーブル再設定
            sWork = InitTable()

            ' The list database re-downloaded by InitTable and any leftover documents are removed;
            ' .exe files stay for the Closed handler.
            Call Del_AllWork()    'アップ作業ファイル群の削除

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, pb_csMsgTitle_01)
            ' After any failure only Close stays enabled, so the user can do nothing but exit.
            btnDownLoad.Enabled = False
            btnStop.Enabled = False
            btnClose.Enabled = True
            dgWebUpdate.Enabled = False

        End Try

    End Sub

    ''' <summary>
    ''' Only sets the flag; the download loop notices it at the start of its next row.
    ''' </summary>
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Call DelFocus()
        pv_bStopFlg = True       'ダウンロード中止をセット
    End Sub

    ''' <summary>
    ''' Appends one log row. VALUES relies on the table's column order being ID, Date, FileName,
    ''' UpdDate, Text, Priority. Returns "" or the error text.
    ''' </summary>
    Private Function AddUpdateLog(ByVal strctLog As mdlCommon.UPDATE_LOG) As String
        Dim cn As New OleDbConnection()   '（データベースへの）接続オブジェクトを作成
        Dim sSQL As String                'SQL文を格納できるようにする
        Dim cmd As OleDbCommand
        Dim sRc As String
        Dim sWork As String
        Dim sText As String
        Dim dNow As Date

        Try

            'Update.log.mdbファイルのアップデート（ダウンロード済み）
            sSQL = "INSERT INTO WebUpdateLog"

            ' OLE DB binds "?" markers by position, so parameters are added in column order and
            ' their names are ignored.
            sSQL = sSQL & " VALUES (?,?,?,?,?,?)"
            dNow = Now
            ' Text is cut to 255 characters and trimmed.
            If strctLog.sText.Length > 255 Then
                sText = Trim(Strings.Left(strctLog.sText, 255))
            Else
                sText = Trim(strctLog.sText)
            End If

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pv_sLogFileName & ";Persist Security Info=False"
            cn.Open()
            cmd = New OleDbCommand(sSQL, cn)
            cmd.Parameters.AddWithValue("@ID", strctLog.iID)
            ' The entry date is stored without its time part.
            cmd.Parameters.Add("@Date", OleDbType.Date).Value = strctLog.dDate.Date
            cmd.Parameters.AddWithValue("@FileName", strctLog.sFileName & "")
            ' Rebuilt from Now's parts so that fractions of a second are dropped from the stored
            ' update time.
            cmd.Parameters.Add("@UpdDate", OleDbType.Date).Value = _
                New Date(dNow.Year, dNow.Month, dNow.Day, dNow.Hour, dNow.Minute, dNow.Second)
            cmd.Parameters.AddWithValue("@Text", sText)
            cmd.Parameters.AddWithValue("@Priority", strctLog.iPriority)
            cmd.ExecuteNonQuery()
            cn.Close()

            sRc = ""

        Catch ex As Exception
            sWork = Err.Number & ":" & Err.Description
            cn.Close()
            sRc = sWork
        End Try
        Return sRc

    End Function

    ''' <summary>
    ''' Adds one ID to NoLoad. Only connection failures are returned; insert errors such as a
    ''' rejected duplicate are ignored.
    ''' </summary>
    Private Function AddNoLoad(ByVal iID As Integer) As String
        Dim cn As New OleDbConnection()   '（データベースへの）接続オブジェクトを作成
        Dim sSQL As String                'SQL文を格納できるようにする
        Dim cmd As OleDbCommand
        Dim sRc As String

        Try
            sSQL = "INSERT INTO NoLoad"

            sSQL = sSQL & " VALUES("
            ' The ID is an Integer, so it is written as plain digits into the statement.
            sSQL = sSQL & iID & ")"

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pv_sLogFileName & ";Persist Security Info=False"
            cn.Open()
            Try
                ' Errors from the statement itself are discarded, so the caller still receives "".
                cmd = New OleDbCommand(sSQL, cn)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                'コマンド空打ち
            End Try
            cn.Close()

            sRc = ""

        Catch ex As Exception
            sRc = Err.Number & ":" & Err.Description
            cn.Close()
        End Try

        Return sRc

    End Function

    ''' <summary>
    ''' Empties NoLoad before the download loop fills it again. As in AddNoLoad, only connection
    ''' failures are returned.
    ''' </summary>
    Private Function DelNoLoad() As String
        Dim cn As New OleDbConnection()   '（データベースへの）接続オブジェクトを作成
        Dim sSQL As String                'SQL文を格納できるようにする
        Dim cmd As OleDbCommand
        Dim sRc As String

        Try
            sSQL = "DELETE FROM NoLoad"

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pv_sLogFileName & ";Persist Security Info=False"
            cn.Open()

            Try
                cmd = New OleDbCommand(sSQL, cn)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                'コマンド空打ち
            End Try
            cn.Close()

            sRc = ""

        Catch ex As Exception
            sRc = Err.Number & ":" & Err.Description
            cn.Close()
        End Try

        Return sRc

    End Function

    ''' <summary>
    ''' Copies every NoLoad ID into pv_iUnLoadID. Errors are only shown, leaving the array as it
    ''' was.
    ''' </summary>
    Private Sub SetUnLoad()
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim ds As New DataSet("DS_RESULT")
        Dim da As OleDbDataAdapter
        Dim dtData As DataTable
        Dim dr As DataRow
        Dim i As Integer
        Dim iRowMax As Integer
        Dim sSQL As String

        Try
            sSQL = "SELECT ID FROM NoLoad"

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pv_sLogFileName & ";Persist Security Info=False"
            da = New OleDbDataAdapter(sSQL, cn)
            da.Fill(ds, pv_csDT_NoLoad)

            dtData = ds.Tables(pv_csDT_NoLoad)
            iRowMax = dtData.Rows.Count

            ' With no rows this becomes an empty array (upper bound -1), so Load_or_UnLoad finds
            ' nothing and returns True.
            ReDim pv_iUnLoadID(iRowMax - 1)
            For i = 0 To iRowMax - 1
                dr = dtData.Rows.Item(i)
                pv_iUnLoadID(i) = dr.Item(0)
            Next

            cn.Close()

        Catch ex As Exception
            MsgBox(Err.Number & ":" & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' True when the ID is absent from pv_iUnLoadID, meaning the row may stay checked. Runs as a
    ''' linear search.
    ''' </summary>
    Private Function Load_or_UnLoad(ByVal iID As Integer) As Boolean
        Dim i As Integer

        For i = 0 To UBound(pv_iUnLoadID)
            If iID = pv_iUnLoadID(i) Then
                Return False
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Deletes the list database from the work directory if present. Returns "" or the delete
    ''' error; Load ignores the result.
    ''' </summary>
    Private Function DelWebUpdateDB() As String
        Dim sWork As String = ""

        Try

            If Dir(pv_sWorkDir & pv_csWebUpdateFileName) <> "" Then
                Try
                    System.IO.File.Delete(pv_sWorkDir & pv_csWebUpdateFileName)
                Catch ex As Exception    'ファイル削除できない時
                    sWork = Err.Number & ":" & Err.Description
                    Return sWork
                End Try
            End If

            Return sWork

        Catch ex As Exception
            sWork = Err.Number & ":" & Err.Description
            Return sWork
        End Try

    End Function

    ''' <summary>
    ''' Places every file in the work directory by its extension. .exe files stay where they are and
    ''' are noted for launch. .mdb files are merged into the index database and deleted. Any other
    ''' file is backed up if it already exists at its destination, moved into the year's data folder
    ''' and made read-only. Returns "" or the last error text.
    ''' </summary>
    Private Function MoveDocumentFiles() As String

        Dim sResult As String = ""
        Dim sWork As String
        Dim sOrgFile As String
        Dim sDwnLodFile As String
        Dim iPos As Integer
        Dim iLen As Integer
        Dim iNendo As Integer
        Dim sInherenceDir As String = ""

        Try
            ' Processes every file present, not only the one just downloaded, so anything left in
            ' the work directory is handled too.
            For Each sOrgFile In Directory.GetFiles(pv_sWorkDir, "*.*")
                ' The name is whatever follows the last backslash or slash.
                iPos = sOrgFile.LastIndexOfAny(New Char() {"\"c, "/"c})
                iLen = Len(sOrgFile)
                sDwnLodFile = sOrgFile.Substring(iPos + 1, (iLen - iPos - 1))
                ' The destination equals the file's own path in the work directory, so the
                ' installer is not moved.
                If Strings.Right(sOrgFile, 3).ToLower = "exe" Then
                    sDwnLodFile = strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & "Update\" & sDwnLodFile
                ElseIf Strings.Right(sOrgFile, 3).ToLower = "mdb" Then
                    ' Every downloaded .mdb, whatever its name, is merged into the index database
                    ' in the database directory.
                    sDwnLodFile = strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & "IndexTbl_B.mdb"
                Else
                    If Strings.Right(sOrgFile, 3).ToLower = "pdf" Then
                        sInherenceDir = "PDF\"
                    ElseIf Strings.Right(sOrgFile, 3).ToLower = "doc" Then
                        sInherenceDir = "Word\"
                    ElseIf Strings.Right(sOrgFile, 3).ToLower = "jtd" Then
                        sInherenceDir = "Ichitaro\"
                    ElseIf Strings.Right(sOrgFile, 3).ToLower = "txt" Then
                        'レイアウトくずれ対策
                        If "0" = sDwnLodFile.Substring(6, 1) Then
                            ' A file whose seventh name character (index 6) is "0" goes to TXT0,
                            ' every other .txt to TXT.
                            sInherenceDir = "TXT0\"
                        Else
                            sInherenceDir = "TXT\"
                        End If
                    End If
                    ' The first four characters of the file name form a subfolder. For example,
                    ' "AB120305.pdf" of year 2009 goes to sDataDir(9) plus
                    ' "PDF\AB12\AB120305.pdf".
                    Dim sVolume As String = sDwnLodFile.Substring(0, 4) & "\"
                    ' The year comes from the list entry with the same name. GetYearByFileName
                    ' returns 0 when none matches.
                    iNendo = GetYearByFileName(sDwnLodFile)

                    ' sDataDir is indexed by the year minus 2000, so 2010 uses index 10.
                    sDwnLodFile = strctMySubject.sDataDir(iNendo - 2000) & IsAppendSeparator(strctMySubject.sDataDir(iNendo - 2000)) _
                        & sInherenceDir & sVolume & sDwnLodFile
                End If

                ' ファイルを上書きで移動する（MDBは除く）
                If Strings.Right(sDwnLodFile, 3).ToLower = "mdb" Then
                    'MDBはテーブル単位で既存のMDBに反映する
                    sWork = UpdateMDB(sDwnLodFile, sOrgFile)
                    If sWork <> "" Then
                        MessageBox.Show(pv_csMsg_05, pb_csMsgTitle_01, _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        sResult = sWork
                    End If

                    ' The downloaded database is deleted even when the merge failed; the failure
                    ' is reported through sResult.
                    System.IO.File.Delete(sOrgFile)

                    ' A merged index database always leads to the rebuild offer at close.
                    pv_bBootRebuildDB = True

                ElseIf Strings.Right(sOrgFile, 3).ToLower = "exe" Then
                    ' Kept for the Closed handler, which launches this path after Del_AllWork has
                    ' run.
                    pv_sUpdateProgramFile = sDwnLodFile
                    pv_bProgramUpdate = True
                Else

                    ' An existing copy is renamed aside first, because File.Move fails when the
                    ' destination exists.
                    If System.IO.File.Exists(sDwnLodFile) Then  'コピー先にファイルがある時
                        Call FileBackUp(sDwnLodFile)    '同名ファイルでバックアップ（別ファイル名で作る）
                    End If

                    'ファイルの移動　コピー先のフォルダが存在しない時は、フォルダを作成してから移動
                    Dim sTargetDir As String
                    Dim sTargetUpDir As String

                    Try

                        '　コピー先のフォルダが存在しない場合は、作成した後に移動を行う
                        System.IO.File.Move(sOrgFile, sDwnLodFile)
                    Catch ex As Exception
                        ' The first Move failed, so the destination's folder and its parent are
                        ' created and the Move is retried once. Deeper missing folders make the
                        ' retry fail.
                        sTargetDir = sDwnLodFile.Substring(0, sDwnLodFile.LastIndexOf("\"))
                        sTargetUpDir = sTargetDir.Substring(0, sTargetDir.LastIndexOf("\"))

                        If Not Directory.Exists(sTargetUpDir) Then
                            MkDir(sTargetUpDir)
                        End If
                        If Not Directory.Exists(sTargetDir) Then
                            MkDir(sTargetDir)
                        End If
                        ' A second failure escapes to the outer Catch, and the remaining files are
                        ' left unprocessed.
                        System.IO.File.Move(sOrgFile, sDwnLodFile)
                    Finally

                    End Try

                    '読み取り専用属性にする
                    System.IO.File.SetAttributes(sDwnLodFile, IO.FileAttributes.ReadOnly)

                    '問題資料ファイルなら
                    If Strings.Right(sOrgFile, 3).ToLower = "doc" Or Strings.Right(sOrgFile, 3).ToLower = "jtd" Then  'ドキュメント、一太郎ファイル
                        ' Placed .doc and .jtd files request the rebuild offer; .pdf and .txt
                        ' files do not.
                        pv_bBootRebuildDB = True
                    End If
                End If

            Next
            Return sResult
        Catch ex As Exception
            sWork = Err.Description
            sResult = sWork
            Return sResult
        End Try

    End Function

    'ダウンロード一覧（strctWebUpdate）でのそのファイルの年度
    Private Function GetYearByFileName(ByVal sFileName As String) As Integer
        Dim i As Integer

        ' Compares names case-insensitively and returns the first match. Returns 0 when the array
        ' has no such name.
        For i = 0 To UBound(strctWebUpdate)
            If strctWebUpdate(i).sFileName.ToLower = sFileName.ToLower Then
                Return strctWebUpdate(i).iYear
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Renames an existing file to the first free numbered name: name.001, then name.002 and so on.
    ''' The attributes are cleared first so that a read-only copy can be moved.
    ''' </summary>
    Private Sub FileBackUp(ByVal sFileName As String)
        'オリジナルファイルコピー先にバックアップ
        Try
            Dim iBackNo As Integer = 1
            Dim sBackNo As String = Strings.Right("00" & iBackNo.ToString, 3)

            ' Right("00" & n, 3) pads to three digits: 1 gives "001", 12 gives "012". Past 999
            ' only the last three digits are kept, so 1000 gives "000".
            While Dir(sFileName & "." & sBackNo, FileAttribute.Normal) <> ""
                iBackNo = iBackNo + 1
                sBackNo = Strings.Right("00" & iBackNo.ToString, 3)
            End While
            ' Placed files are read-only, so this is needed before the rename.
            Call System.IO.File.SetAttributes(sFileName, FileAttributes.Normal)

            System.IO.File.Move(sFileName, sFileName & "." & sBackNo)
        Catch ex As Exception
            MessageBox.Show("(FileBackUp)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try
    End Sub

    '作業ファイルの削除
    Private Sub Del_AllWork()

        Dim sFileName As String
        ' Each pattern clears the attributes before deleting, since downloaded files may still
        ' carry read-only. .exe files are left in place.
        For Each sFileName In Directory.GetFiles(pv_sWorkDir, "*.mdb")
            System.IO.File.SetAttributes(sFileName, FileAttributes.Normal)
            System.IO.File.Delete(sFileName)
        Next

        For Each sFileName In Directory.GetFiles(pv_sWorkDir, "*.doc")
            System.IO.File.SetAttributes(sFileName, FileAttributes.Normal)
            System.IO.File.Delete(sFileName)
        Next

        For Each sFileName In Directory.GetFiles(pv_sWorkDir, "*.jtd")
            System.IO.File.SetAttributes(sFileName, FileAttributes.Normal)
            System.IO.File.Delete(sFileName)
        Next

        For Each sFileName In Directory.GetFiles(pv_sWorkDir, "*.pdf")
            System.IO.File.SetAttributes(sFileName, FileAttributes.Normal)
            System.IO.File.Delete(sFileName)
        Next

        For Each sFileName In Directory.GetFiles(pv_sWorkDir, "*.txt")
            System.IO.File.SetAttributes(sFileName, FileAttributes.Normal)
            System.IO.File.Delete(sFileName)
        Next

    End Sub

    'クリックされた行の選択
    Private Sub dgWebUpdate_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgWebUpdate.MouseDown

        'カレントのセル位置を合わせ、DataSetをPickup
        Dim DataSet1 As DataSet = DirectCast(dgWebUpdate.DataSource, DataSet)
        ' Keeps the clicked row selected for clicks outside the check column. A click on the check
        ' column is left to MouseUp.
        Dim dt As DataTable = DataSet1.Tables(dgWebUpdate.DataMember)
        Dim iCol As Integer
        Dim iRow As Integer

        Try
            'マウスが現在あるセル位置を取得する
            Dim hti As DataGrid.HitTestInfo = CType(sender, DataGrid).HitTest(e.X, e.Y)

            ' Row and Column come from the grid hit test; outside the cells the row is negative
            ' and the column is -1.
            iRow = hti.Row
            iCol = hti.Column

            'クリックされた場所がコントロールの範囲外か調べる
            If iRow < 0 Then
                'ここは見出し部分（上に＊が付いてるのを消すため）
                Return
            End If

            ' Clicks below the last data row are ignored.
            If iRow > GetMaxRow(dgWebUpdate) - 1 Then
                Exit Sub
            End If

            'チェックマーク列をカレントにない場合に、セルを指定してカレントにしないと
            'チェックマークを入れた時に1行目にチェックマークが入ってしまう
            If iCol <> 1 AndAlso iCol <> -1 Then
                ' Selecting the clicked row here makes it current, so the MouseUp toggle goes to
                ' the intended row.
                dgWebUpdate.UnSelect(dgWebUpdate.CurrentRowIndex)
                dgWebUpdate.Select(iRow)
            End If

            '再描画
            dgWebUpdate.Refresh()

        Catch ex As Exception
            MessageBox.Show("(dgWebUpdate_MouseDown)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the check on a click in column 1 and reselects the row. A click on the content
    ''' column passes the cell text to GetURL and opens any non-empty result.
    ''' </summary>
    Private Sub dgWebUpdate_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgWebUpdate.MouseUp
        Dim bFlg As Boolean
        Dim sURL As String
        'マウスが現在あるセル位置を取得する
        Dim hti As DataGrid.HitTestInfo = CType(sender, DataGrid).HitTest(e.X, e.Y)
        Dim iCol As Integer
        Dim iRow As Integer
        Dim i As Integer

        iRow = hti.Row
        iCol = hti.Column

        ' Ignores header clicks and clicks below the data.
        If iRow > GetMaxRow(dgWebUpdate) - 1 Or iRow < 0 Then
            Exit Sub
        End If

        'チェックマークをクリックされていればデータを反転する
        If iCol = 1 Then
            ' Writing through the grid indexer updates the bound table, which the download loop
            ' reads for the check.
            bFlg = dgWebUpdate.Item(iRow, iCol)
            dgWebUpdate.Item(iRow, iCol) = Not bFlg
        End If

        '再描画
        If iRow >= 0 Then
            dgWebUpdate.UnSelect(dgWebUpdate.CurrentRowIndex)
            DirectCast(sender, DataGrid).UnSelect(iRow)
            DirectCast(sender, DataGrid).Select(iRow)
        End If

        ' Looks up the content column by its header. If no header matches, i ends one past the
        ' last index and never equals a hit column.
        For i = 0 To UBound(pv_sTbl1MappingName)
            If pv_sTbl1MappingName(i) = "内容" Then
                Exit For
            End If
        Next

        ' With the current headers the content column is index 5.
        If iCol = i Then
            sURL = dgWebUpdate.Item(iRow, iCol)
            sURL = GetURL(sURL)
            If sURL <> "" Then
                ' Process.Start opens the returned text with the shell's default handler.
                System.Diagnostics.Process.Start(sURL)
            End If
        End If

        dgWebUpdate.Refresh()

    End Sub

    ''' <summary>
    ''' Keeps whole-row selection whenever the current cell moves, for keyboard moves too.
    ''' </summary>
    Private Sub dgWebUpdate_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgWebUpdate.CurrentCellChanged
        Dim DataSet1 As DataSet = DirectCast(dgWebUpdate.DataSource, DataSet)
        Dim dt As DataTable = DataSet1.Tables(dgWebUpdate.DataMember)
        Dim iRow As Integer

        iRow = dgWebUpdate.CurrentRowIndex

        If dt.Rows.Count > 0 Then
            ' Clamps the current row index to the last row so that Select never receives an index
            ' past the table end.
            If iRow >= dt.Rows.Count Then
                iRow = dt.Rows.Count - 1
            End If

            dgWebUpdate.UnSelect(iRow)
            dgWebUpdate.Select(iRow)

        End If
    End Sub

    ''' <summary>
    ''' Reloads the log in history order (by update date) into strctUpdateLog before opening
    ''' frmWebUpdHistory. An empty log shows a message instead.
    ''' </summary>
    Private Sub btnHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistory.Click
        Dim frmUpdHistory As Form = New frmWebUpdHistory()

        Try
            Call DelFocus()
            ' The result is not checked. After a failed read, strctUpdateLog keeps whatever the
            ' last successful read left there.
            Call Get_AllDataLogMDB(1)
            ' Get_AllDataLogMDB sets the array to Nothing when the log has no rows.
            If IsNothing(strctUpdateLog) Then
                MessageBox.Show("現在ログはありません", pb_csMsgTitle_02, _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            frmUpdHistory.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("(btnHistory_Click)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

    End Sub

#Region "複数時関数群"
    ''' <summary>
    ''' Erases every row of WebUpdateLog and NoLoad after the seven-step sequence and an OK
    ''' confirmation. Once both deletes succeed the counter returns to 0.
    ''' </summary>
    Private Sub Panel1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelCtrl.DoubleClick
        'クリック判定用変数が７の時のみ動く
        Dim cn As New OleDbConnection()   '（データベースへの）接続オブジェクトを作成
        Dim sSQL As String                'SQL文を格納できるようにする
        Dim cmd As OleDbCommand

        Try
            ' Any double-click outside state 7 resets the sequence.
            If pv_iEnableFlg <> 7 Then
                pv_iEnableFlg = 0
                Exit Sub
            End If

            Select Case MessageBox.Show("アップデートログを消去しますか？", pb_csMsgTitle_02, _
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

                ' OK falls through to the deletes below.
                Case DialogResult.OK

                Case DialogResult.Cancel
                    pv_iEnableFlg = 0
                    Exit Sub
            End Select

            ' Both deletes use one connection. If the first fails, the second does not run and the
            ' counter keeps its value.
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pv_sLogFileName & ";Persist Security Info=False"
            cn.Open()
            '履歴ファイル消去
            sSQL = "DELETE FROM WebUpdateLog "
            cmd = New OleDbCommand(sSQL, cn)
            cmd.ExecuteNonQuery()

            'ＮｏＬｏａｄファイル消去
            sSQL = "DELETE FROM NoLoad "
            cmd = New OleDbCommand(sSQL, cn)
            cmd.ExecuteNonQuery()

            cn.Close()
            pv_iEnableFlg = 0    'クリック判定用変数を初期化

        Catch ex As Exception
            MessageBox.Show("(Panel1_DoubleClick)エラー番号：" & Err.Number & ControlChars.CrLf & Err.Description, pb_csMsgTitle_01)
        End Try

    End Sub

    ''' <summary>
    ''' Advances the sequence on panel clicks at steps 0, 2 and 4 and keeps state 7. Any other state
    ''' resets the counter, because a panel click is out of turn there.
    ''' </summary>
    Private Sub Panel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelCtrl.Click
        'クリック判定用変数（pv_iEnableFlg)が、0,2,4,の時のみクリックにより値が変わる
        Select Case pv_iEnableFlg
            Case 0, 2, 4
                pv_iEnableFlg = pv_iEnableFlg + 1

            ' A click also fires during the final double-click, so state 7 must survive it.
            Case 7
            '変更なし（アップデートログ消去が可能になる）

            Case 1, 3, 5, 6
                '１、３は不正なクリックなので、クリック判定用変数を初期化
                pv_iEnableFlg = 0
            Case Else
                pv_iEnableFlg = 0

        End Select

    End Sub

    ''' <summary>
    ''' Advances the sequence on progress bar clicks at steps 1, 3 and 5; any other click resets it.
    ''' </summary>
    Private Sub ProgressBar1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgressBar1.Click
        'クリック判定用変数（pv_iEnableFlg)が、1,3,5,の時のみクリックにより値が変わる
        Select Case pv_iEnableFlg
            Case 1, 3, 5
                pv_iEnableFlg = pv_iEnableFlg + 1
            Case Else
                '自由
                pv_iEnableFlg = 0

        End Select

    End Sub

    ''' <summary>
    ''' Leaving the close button completes step 6 to 7. Passing over the button at any other time
    ''' resets the sequence.
    ''' </summary>
    Private Sub btnClose_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.MouseLeave
        'クリック判定用変数（pv_iEnableFlg)が、6の時のみクリックにより値が変わる
        Select Case pv_iEnableFlg
            Case 6
                pv_iEnableFlg = pv_iEnableFlg + 1
            Case Else
                '自由
                pv_iEnableFlg = 0

        End Select

    End Sub
#End Region

#Region "ＣＢをマージ"

    ''' <summary>
    ''' Merges a downloaded index database into the installed one. The known tables present in the
    ''' download are merged in a fixed order, and the first failing table stops the rest. sOrgMdb is
    ''' the installed database and sDownloadMdb the downloaded one. Returns "" or the error text.
    ''' </summary>
    Private Function UpdateMDB(ByVal sOrgMdb As String, ByVal sDownloadMdb As String) As String
        'ダウンロードしたMDBの内容を既存のMDBに反映する
        Dim sRc As String = ""
        Dim sResult As String = ""
        Dim sArray() As String
        Dim sTableName As String
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim b_dt As DataTable
        Dim br As DataRow
        Dim iRowMax As Integer
        Dim i As Integer

        Try
            ' Both files must exist; a missing one is reported by name.
            If System.IO.File.Exists(sOrgMdb) = False Then
                sResult = "ファイル[" & sOrgMdb & "]がありません"
                Throw New System.Exception(sResult)
            End If

            If System.IO.File.Exists(sDownloadMdb) = False Then
                sResult = "ファイル[" & sDownloadMdb & "]がありません"
                Throw New System.Exception(sResult)
            End If

            '現在のテーブル名の一覧を取得
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDownloadMdb & ";Persist Security Info=False"
            cn.Open()
            ' The restriction array filters the schema rowset to user tables only, excluding
            ' system tables and views.
            b_dt = cn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables,
            New Object() {Nothing, Nothing, Nothing, "TABLE"})
            iRowMax = b_dt.Rows.Count
            cn.Close()
            ' With no tables this is an empty array and no table is merged.
            ReDim sArray(iRowMax - 1)
            i = 0
            For Each br In b_dt.Rows
                ' Column 2 of the tables schema rowset is TABLE_NAME.
                sArray(i) = br.Item(2)
                i = i + 1
            Next

            ' "BunruiIndex"，"FileIndex"テーブルの処理
            sTableName = "BunruiIndex"

            ' Table presence is tested by exact name, so a download may carry any subset of these
            ' tables.
            If ExistTable(sTableName, sArray) Then
                sResult = UpdateBunruiIndex(sOrgMdb, sDownloadMdb)
                If sResult <> "" Then
                    Throw New Exception(sResult)
                End If
            End If

            sTableName = "FileIndex"

            If ExistTable(sTableName, sArray) Then
                sResult = UpdateFileIndex(sOrgMdb, sDownloadMdb)
                If sResult <> "" Then
                    Throw New Exception(sResult)
                End If
            End If

            sTableName = "UnivIndex"

            If ExistTable(sTableName, sArray) Then
                sResult = UpdateUnivIndex(sOrgMdb, sDownloadMdb)
                If sResult <> "" Then
                    Throw New Exception(sResult)
                End If
            End If

            ' MainIndex is merged last. Its target is a different database file (see
            ' UpdateMainIndex).
            sTableName = "MainIndex"
            If ExistTable(sTableName, sArray) Then
                sResult = UpdateMainIndex(sOrgMdb, sDownloadMdb)
                If sResult <> "" Then
                    Throw New Exception(sResult)
                End If
            End If

        Catch ex As Exception
            sRc = ex.Message
        End Try

        Return sRc

    End Function

    ''' <summary>
    ''' Exact match against the listed names. Option Compare Binary makes "=" case-sensitive, so
    ''' "fileindex" would not match "FileIndex".
    ''' </summary>
    Private Function ExistTable(ByVal sTableName As String, _
        ByVal sArray() As String) As Boolean
        Dim sWork As String

        For Each sWork In sArray
            ' Returns True at the first match.
            If sTableName = sWork Then
                Return True
            End If
        Next
        Return False

    End Function

    'SQLのパラメータを順番に設定する
    Private Sub SetParameters(ByVal cmd As OleDbCommand, ByVal oParams() As Object)
        ' Adds the values as parameters @p0, @p1 and so on, in array order. OLE DB binds them to
        ' the "?" markers by position, so the array order must follow the markers.
        Dim iParam As Integer

        For iParam = 0 To UBound(oParams)
            cmd.Parameters.AddWithValue("@p" & iParam, oParams(iParam))
        Next
    End Sub

    ''' <summary>
    ''' Upserts every BunruiIndex row from the download into the installed database, keyed on
    ''' BunruiCode. Rows that exist are updated and the rest inserted. Rows written before a failure
    ''' stay written, since no transaction is used. Returns "" or the error text.
    ''' </summary>
    Private Function UpdateBunruiIndex(ByVal sOrgMdb As String, ByVal sDownloadMdb As String) As String
        Dim cmd As OleDbCommand
        Dim sRc As String = ""
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim ds As New DataSet("DS_RESULT")
        Dim ds2 As DataSet
        Dim da As OleDbDataAdapter
        Dim dt_d As DataTable
        Dim dt_o As DataTable
        Dim db As DataRow
        Dim i As Integer
        Dim iRowMax As Integer
        Dim iRowMax2 As Integer
        Dim sSQL As String
        Dim oParams() As Object

        Try
            sSQL = "SELECT BunruiCode,Lebel,DaiBunruiCode,ChuBunruiCode,BunruiName,BunruiName2 FROM BunruiIndex"
            ' Both databases are opened with the same database password.
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDownloadMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()
            da = New OleDbDataAdapter(sSQL, cn)
            da.Fill(ds, "t_BunruiIndex")
            cn.Close()

            'データセットをデータテーブルに紐づけ
            dt_d = ds.Tables("t_BunruiIndex")
            'データテーブルのレコード数分ループ
            iRowMax = dt_d.Rows.Count
            ' One connection to the installed database serves every lookup and write in the loop.
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sOrgMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()
            For i = 0 To iRowMax - 1
                ds2 = New DataSet("DS_RESULT")
                db = dt_d.Rows.Item(i)
                '分類コード
                sSQL = "SELECT * FROM BunruiIndex WHERE BunruiCode=?"
                da = New OleDbDataAdapter(sSQL, cn)
                ' The lookup binds the key as a parameter, so the code's value never enters the
                ' SQL text.
                da.SelectCommand.Parameters.AddWithValue("@BunruiCode", db.Item(0))
                da.Fill(ds2, "t_BunruiIndex2")
                'データセットをデータテーブルに紐づけ
                dt_o = ds2.Tables("t_BunruiIndex2")
                iRowMax2 = dt_o.Rows.Count

                '追加データの項目に値が無い場合（例：空欄） => スペース１つ
                If db.Item(4) & "" = "" Then
                    ' Empty or null name fields are written as a single space instead. Only the
                    ' in-memory row is changed.
                    db.Item(4) = " "
                End If
                If db.Item(5) & "" = "" Then
                    db.Item(5) = " "
                End If

                ' No existing row: insert. VALUES relies on the target's column order matching the
                ' SELECT order.
                If iRowMax2 = 0 Then
                    '追加
                    sSQL = "INSERT INTO BunruiIndex VALUES(?,?,?,?,?,?)"
                    oParams = New Object() {db.Item(0), db.Item(1), db.Item(2), db.Item(3), db.Item(4), db.Item(5)}
                Else
                    '更新
                    sSQL = "UPDATE BunruiIndex SET Lebel=?"
                    sSQL = sSQL & ",DaiBunruiCode=?"
                    sSQL = sSQL & ",ChuBunruiCode=?"
                    sSQL = sSQL & ",BunruiName=?"
                    sSQL = sSQL & ",BunruiName2=?"
                    sSQL = sSQL & " WHERE BunruiCode=?"
                    ' The key goes last so that it binds to the WHERE marker after the five SET
                    ' markers.
                    oParams = New Object() {db.Item(1), db.Item(2), db.Item(3), db.Item(4), db.Item(5), db.Item(0)}

                End If

                cmd = New OleDbCommand(sSQL, cn)
                ' Parameter order must match the "?" order of whichever statement was chosen.
                SetParameters(cmd, oParams)
                cmd.ExecuteNonQuery()

            Next
            cn.Close()

        Catch ex As Exception
            sRc = ex.Message
            cn.Close()
        End Try

        Return sRc

    End Function

    ''' <summary>
    ''' Same upsert as UpdateBunruiIndex for FileIndex, keyed on FileID. Empty values in the five
    ''' text fields from FileNo onward are written as one space. Returns "" or the error text.
    ''' </summary>
    Private Function UpdateFileIndex(ByVal sOrgMdb As String, ByVal sDownloadMdb As String) As String
        Dim cmd As OleDbCommand
        Dim sRc As String = ""
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim ds As New DataSet("DS_RESULT")
        Dim ds2 As DataSet
        Dim da As OleDbDataAdapter
        Dim dt_d As DataTable
        Dim dt_o As DataTable
        Dim db As DataRow
        Dim i As Integer
        Dim iRowMax As Integer
        Dim iRowMax2 As Integer
        Dim sSQL As String
        Dim oParams() As Object

        Try
            sSQL = "SELECT FileID,NendoCode,UnivCode,FileNo,NitteiInfo,GakubuInfo,GakubuCode,NyushiInfo FROM FileIndex"
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDownloadMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()
            da = New OleDbDataAdapter(sSQL, cn)
            da.Fill(ds, "t_FileIndex")
            cn.Close()

            'データセットをデータテーブルに紐づけ
            dt_d = ds.Tables("t_FileIndex")
            'データテーブルのレコード数分ループ
            iRowMax = dt_d.Rows.Count

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sOrgMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()

            For i = 0 To iRowMax - 1
                ds2 = New DataSet("DS_RESULT")
                db = dt_d.Rows.Item(i)

                ' Looks up the installed row by FileID; zero rows means insert, any rows mean
                ' update.
                sSQL = "SELECT * FROM FileIndex WHERE FileID=?"
                da = New OleDbDataAdapter(sSQL, cn)
                da.SelectCommand.Parameters.AddWithValue("@FileID", db.Item(0))
                da.Fill(ds2, "t_FileIndex2")
                'データセットをデータテーブルに紐づけ
                dt_o = ds2.Tables("t_FileIndex2")
                iRowMax2 = dt_o.Rows.Count

                '追加データの項目に値が無い場合（例：空欄） => スペース１つ
                If db.Item(3) & "" = "" Then
                    db.Item(3) = " "
                End If
                If db.Item(4) & "" = "" Then
                    db.Item(4) = " "
                End If
                If db.Item(5) & "" = "" Then
                    db.Item(5) = " "
                End If
                If db.Item(6) & "" = "" Then
                    db.Item(6) = " "
                End If
                If db.Item(7) & "" = "" Then
                    db.Item(7) = " "
                End If

                If iRowMax2 = 0 Then
                    '追加
                    sSQL = "INSERT INTO FileIndex VALUES(?,?,?,?,?,?,?,?)"
                    ' Insert uses all eight fields in SELECT order, which must match the target
                    ' table's column order.
                    oParams = New Object() {db.Item(0), db.Item(1), db.Item(2), db.Item(3), _
                        db.Item(4), db.Item(5), db.Item(6), db.Item(7)}
                Else
                    '更新
                    sSQL = "UPDATE FileIndex SET NendoCode=?"
                    sSQL = sSQL & ",UnivCode=?"
                    sSQL = sSQL & ",FileNo=?"
                    sSQL = sSQL & ",NitteiInfo=?"
                    sSQL = sSQL & ",GakubuInfo=?"
                    sSQL = sSQL & ",GakubuCode=?"
                    sSQL = sSQL & ",NyushiInfo=?"
                    sSQL = sSQL & " WHERE FileID=?"
                    ' Update sets the seven non-key fields and binds FileID last for the WHERE
                    ' marker.
                    oParams = New Object() {db.Item(1), db.Item(2), db.Item(3), db.Item(4), _
                        db.Item(5), db.Item(6), db.Item(7), db.Item(0)}
                End If
                cmd = New OleDbCommand(sSQL, cn)
                SetParameters(cmd, oParams)
                cmd.ExecuteNonQuery()


            Next
            cn.Close()

        Catch ex As Exception
            sRc = ex.Message
            cn.Close()
        End Try

        Return sRc

    End Function

    ''' <summary>
    ''' Same upsert for UnivIndex, keyed on UnivCode. Empty reading and prefecture fields are
    ''' written as one space. Returns "" or the error text.
    ''' </summary>
    Private Function UpdateUnivIndex(ByVal sOrgMdb As String, ByVal sDownloadMdb As String) As String
        Dim cmd As OleDbCommand
        Dim sRc As String = ""
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim ds As New DataSet("DS_RESULT")
        Dim ds2 As DataSet
        Dim da As OleDbDataAdapter
        Dim dt_d As DataTable
        Dim dt_o As DataTable
        Dim db As DataRow
        Dim i As Integer
        Dim iRowMax As Integer
        Dim iRowMax2 As Integer
        Dim sSQL As String
        Dim oParams() As Object

        Try
            '大学コード,大学名,大学名（ふりがな）,都道府県コード,五十音タイプ,校種
            sSQL = "SELECT UnivCode,UnivName,Furigana,PrefCode,AiueoCode,KousyuCode FROM UnivIndex"
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDownloadMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()
            da = New OleDbDataAdapter(sSQL, cn)
            da.Fill(ds, "t_UnivIndex")
            cn.Close()

            'データセットをデータテーブルに紐づけ
            dt_d = ds.Tables("t_UnivIndex")
            'データテーブルのレコード数分ループ
            iRowMax = dt_d.Rows.Count

            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sOrgMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()

            For i = 0 To iRowMax - 1
                ds2 = New DataSet("DS_RESULT")
                db = dt_d.Rows.Item(i)

                sSQL = "SELECT * FROM UnivIndex WHERE UnivCode=?"
                da = New OleDbDataAdapter(sSQL, cn)
                da.SelectCommand.Parameters.AddWithValue("@UnivCode", db.Item(0))
                da.Fill(ds2, "t_UnivIndex2")
                'データセットをデータテーブルに紐づけ
                dt_o = ds2.Tables("t_UnivIndex2")
                iRowMax2 = dt_o.Rows.Count
                '追加データの項目に値が無い場合（例：空欄） => スペース１つ
                If db.Item(2) & "" = "" Then
                    db.Item(2) = " "
                End If
                If db.Item(3) & "" = "" Then
                    db.Item(3) = " "
                End If

                If iRowMax2 = 0 Then
                    '追加
                    sSQL = "INSERT INTO UnivIndex VALUES(?,?,?,?,?,?)"
                    ' Insert passes all six fields in SELECT order, relying on the target's column
                    ' order.
                    oParams = New Object() {db.Item(0), db.Item(1), db.Item(2), db.Item(3), db.Item(4), db.Item(5)}

                Else
                    '更新
                    sSQL = "UPDATE UnivIndex SET UnivName=?"
                    sSQL = sSQL & ",Furigana=?"
                    sSQL = sSQL & ",PrefCode=?"
                    sSQL = sSQL & ",AiueoCode=?"
                    sSQL = sSQL & ",KousyuCode=?"
                    sSQL = sSQL & " WHERE UnivCode=?"
                    oParams = New Object() {db.Item(1), db.Item(2), db.Item(3), db.Item(4), db.Item(5), db.Item(0)}

                End If

                cmd = New OleDbCommand(sSQL, cn)
                SetParameters(cmd, oParams)
                cmd.ExecuteNonQuery()

            Next
            cn.Close()

        Catch ex As Exception
            sRc = ex.Message
            cn.Close()
        End Try

        Return sRc

    End Function

    ''' <summary>
    ''' Upserts MainIndex rows keyed on FileID plus DaimonID into a separate master database. It
    ''' then clears every YearSelect flag in the installed database. Blank text fields become one
    ''' space, and blank Bunrui1 to Bunrui8 become "0". Returns "" or the error text.
    ''' </summary>
    Private Function UpdateMainIndex(ByVal sOrgMdb As String, ByVal sDownloadMdb As String) As String
        Dim cmd As OleDbCommand
        Dim sRc As String = ""
        Dim cn As OleDbConnection = New OleDbConnection()
        Dim ds As New DataSet("DS_RESULT")
        Dim ds2 As DataSet
        Dim da As OleDbDataAdapter
        Dim dt_d As DataTable
        Dim dt_o As DataTable
        Dim db As DataRow
        Dim i As Integer
        Dim iRowMax As Integer
        Dim iRowMax2 As Integer
        Dim sSQL As String
        Dim oParams() As Object

        Try
            'FileID,DaimonID,NendoCode,UnivCode
            'DaimonNo,DocExistCode,AnsExistCode
            'Bunrui1,Bunrui2,Bunrui3,Bunrui4,Bunrui5,Bunrui6,Bunrui7,Bunrui8
            'KaihouCode,NanidoCode
            'ExamText,MainMemo,ExtraMemo
            sSQL = "SELECT FileID,DaimonID,NendoCode,UnivCode,DaimonNo,DocExistCode,AnsExistCode,Bunrui1,Bunrui2,Bunrui3,Bunrui4,Bunrui5,Bunrui6,Bunrui7,Bunrui8,KaihouCode,NanidoCode,ExamText,MainMemo,ExtraMemo,UserFlag FROM MainIndex"
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDownloadMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()
            da = New OleDbDataAdapter(sSQL, cn)
            da.Fill(ds, "t_MainIndex")
            cn.Close()

            'データセットをデータテーブルに紐づけ
            dt_d = ds.Tables("t_MainIndex")
            'データテーブルのレコード数分ループ
            iRowMax = dt_d.Rows.Count

            ' The target is the installed path with its last four characters replaced by
            ' "_Master.mdb". For example, ...\IndexTbl_B.mdb becomes ...\IndexTbl_B_Master.mdb.
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Strings.Left(sOrgMdb, sOrgMdb.Length - 4) & "_Master.mdb;Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()
            For i = 0 To iRowMax - 1
                ds2 = New DataSet("DS_RESULT")
                db = dt_d.Rows.Item(i)

                ' Both key parts are bound, in the same order as the two markers.
                sSQL = "SELECT * FROM MainIndex WHERE FileID=? AND DaimonID=?"
                da = New OleDbDataAdapter(sSQL, cn)
                da.SelectCommand.Parameters.AddWithValue("@FileID", db.Item(0))
                da.SelectCommand.Parameters.AddWithValue("@DaimonID", db.Item(1))
                da.Fill(ds2, "t_MainIndex2")
                'データセットをデータテーブルに紐づけ
                dt_o = ds2.Tables("t_MainIndex2")
                iRowMax2 = dt_o.Rows.Count
                '追加データの項目に値が無い場合（例：空欄） => スペース１つ
                If db.Item(4) & "" = "" Then
                    db.Item(4) = " "
                End If
                If db.Item(17) & "" = "" Then
                    db.Item(17) = " "
                End If
                If db.Item(18) & "" = "" Then
                    db.Item(18) = " "
                End If
                If db.Item(19) & "" = "" Then
                    db.Item(19) = " "
                End If
                If db.Item(7) & "" = "" Then
                    ' Empty classification fields (columns 7 to 14) become "0" rather than a
                    ' space.
                    db.Item(7) = "0"
                End If
                If db.Item(8) & "" = "" Then
                    db.Item(8) = "0"
                End If
                If db.Item(9) & "" = "" Then
                    db.Item(9) = "0"
                End If
                If db.Item(10) & "" = "" Then
                    db.Item(10) = "0"
                End If
                If db.Item(11) & "" = "" Then
                    db.Item(11) = "0"
                End If
                If db.Item(12) & "" = "" Then
                    db.Item(12) = "0"
                End If
                If db.Item(13) & "" = "" Then
                    db.Item(13) = "0"
                End If
                If db.Item(14) & "" = "" Then
                    db.Item(14) = "0"
                End If

                ' The insert names its 20 columns explicitly. MainMemo (column 18) is read but
                ' never written, so new rows get the table's default for it.
                If iRowMax2 = 0 Then
                    '追加
                    sSQL = "INSERT INTO MainIndex"
                    sSQL = sSQL & "("
                    sSQL = sSQL & "FileID,"
                    sSQL = sSQL & "DaimonID,"
                    sSQL = sSQL & "NendoCode,"
                    sSQL = sSQL & "UnivCode,"
                    sSQL = sSQL & "DaimonNo,"
                    sSQL = sSQL & "DocExistCode,"
                    sSQL = sSQL & "AnsExistCode,"
                    sSQL = sSQL & "Bunrui1,"
                    sSQL = sSQL & "Bunrui2,"
                    sSQL = sSQL & "Bunrui3,"
                    sSQL = sSQL & "Bunrui4,"
                    sSQL = sSQL & "Bunrui5,"
                    sSQL = sSQL & "Bunrui6,"
                    sSQL = sSQL & "Bunrui7,"
                    sSQL = sSQL & "Bunrui8,"
                    sSQL = sSQL & "KaihouCode,"
                    sSQL = sSQL & "NanidoCode,"
                    sSQL = sSQL & "ExamText,"
                    sSQL = sSQL & "ExtraMemo,"
                    sSQL = sSQL & "UserFlag"
                    sSQL = sSQL & ")"
                    sSQL = sSQL & " VALUES("
                    sSQL = sSQL & "?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?"
                    sSQL = sSQL & ")"
                    ' Values skip db.Item(18) so that they stay aligned with the named column
                    ' list.
                    oParams = New Object() {db.Item(0), db.Item(1), db.Item(2), db.Item(3), db.Item(4), _
                        db.Item(5), db.Item(6), db.Item(7), db.Item(8), db.Item(9), db.Item(10), _
                        db.Item(11), db.Item(12), db.Item(13), db.Item(14), db.Item(15), db.Item(16), _
                        db.Item(17), db.Item(19), db.Item(20)}

                Else
                    '更新
                    sSQL = "UPDATE MainIndex SET NendoCode=?"
                    sSQL = sSQL & ",UnivCode=?"
                    sSQL = sSQL & ",DaimonNo=?"
                    sSQL = sSQL & ",DocExistCode=?"
                    sSQL = sSQL & ",AnsExistCode=?"
                    sSQL = sSQL & ",Bunrui1=?"
                    sSQL = sSQL & ",Bunrui2=?"
                    sSQL = sSQL & ",Bunrui3=?"
                    sSQL = sSQL & ",Bunrui4=?"
                    sSQL = sSQL & ",Bunrui5=?"
                    sSQL = sSQL & ",Bunrui6=?"
                    sSQL = sSQL & ",Bunrui7=?"
                    sSQL = sSQL & ",Bunrui8=?"
                    sSQL = sSQL & ",KaihouCode=?"
                    sSQL = sSQL & ",NanidoCode=?"
                    sSQL = sSQL & ",ExamText=?"
                    sSQL = sSQL & ",ExtraMemo=?"
                    sSQL = sSQL & ",UserFlag=?"
                    sSQL = sSQL & " WHERE FileID=?"
                    sSQL = sSQL & " AND DaimonID=?"
                    ' Eighteen SET values, again skipping MainMemo, so existing memos are kept;
                    ' FileID and DaimonID bind last for the WHERE clause.
                    oParams = New Object() {db.Item(2), db.Item(3), db.Item(4), db.Item(5), db.Item(6), _
                        db.Item(7), db.Item(8), db.Item(9), db.Item(10), db.Item(11), db.Item(12), _
                        db.Item(13), db.Item(14), db.Item(15), db.Item(16), db.Item(17), db.Item(19), _
                        db.Item(20), db.Item(0), db.Item(1)}

                End If

                cmd = New OleDbCommand(sSQL, cn)
                SetParameters(cmd, oParams)
                cmd.ExecuteNonQuery()

            Next
            cn.Close()

            '年度指定を無効にする
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sOrgMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;"
            cn.Open()
            ' Brackets are needed because Select is an SQL keyword. Every row's flag is cleared,
            ' not only those for merged years.
            cmd = New OleDbCommand("UPDATE YearSelect SET [Select] = False", cn)
            cmd.ExecuteNonQuery()
            cn.Close()

        Catch ex As Exception
            sRc = ex.Message
            cn.Close()
        End Try

        Return sRc

    End Function
#End Region

    ''' <summary>
    ''' Cancels every close not flagged by bFinished, so the form can only be closed by code paths
    ''' that set the flag first.
    ''' </summary>
    Private Sub frmWebUpdate_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing


        ' bFinished is never reset, so once set, any later close is also accepted.
        If bFinished Then
            'Closeメソッド実行時
            e.Cancel = False

        Else
            'システムメニューの閉じるが実行された時には、元に戻す処理を行う
            '　現在のバージョンで対応（使われ方から考えて、故障対応として除去する場合があると考える）
            e.Cancel = True

        End If

    End Sub
End Class
End Namespace
