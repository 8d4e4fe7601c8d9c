''' <summary>
''' Holds the link state shared by the whole process, the startup routine, a wait helper and the
''' error dialog. Main refuses to run a second copy, chooses the link folder from the app setting or
''' falls back to the built-in default, sets the user's Downloads path, and then runs Frm_Main until
''' it closes. The public fields are read by the forms only after Main has set them.
''' Frm_WatchingOrcaEvents reads udtOrcaLinkOption and the pause flag, and writes to
''' clsOrcaLinkLogs. Errors are shown through ShowMsg_OnError, and an error in Main also ends the
''' process.
''' </summary>
Module Mod_Common
    ''' <summary>
    ''' Must end with a backslash, because file and folder names are appended to it directly.
    ''' </summary>
    Public Const cnBELLATRA_ORCA_LINK_FOLDER_PATH As String = "C:\Quarirel\ObneBex\"

    ''' <summary>
    ''' Filled by Main. Callers append names to it directly, so a setting without a trailing
    ''' backslash gives joined paths.
    ''' </summary>
    Public bellatraOrcaLinkPath As String = ""
    Public bellatraDownloadFolderPath As String = ""    ' ダウンロードフォルダ(末尾"\"なし)
    ''' <summary>
    ''' When this is True, the watcher's timer ticks return before any ORCA request.
    ''' </summary>
    Public bellatraOrcaLinkStopFlag As Boolean = False  ' 連携の一時停止フラグ
    Public udtOrcaLinkOption As tpORCA_LINK_OPTION       ' オプション設定
    Public clsOrcaLinkLogs As New Cls_LinkLogs          ' 連携ログ

    '--------------------------------------------------------------------------------------------
    '　型定義
    '--------------------------------------------------------------------------------------------
    Public Structure tpORCA_API_CONFIG
        Dim intOrcaOperationType As Integer             ' ORCA運用種別
        Dim strOrcaSvrAddress As String                 ' ORCAサーバーアドレス
        Dim strOrcaPortNo As String                     ' ORCAポート番号
        Dim strOrcaAuthUserName As String               ' 認証ユーザー名
        Dim strOrcaAuthUserPasswd As String             ' 認証パスワード
        Dim bolSslAuthMode As Boolean                   ' SSLクライアント認証
        Dim strSslAuthCertFileName As String            ' 証明書ファイル名
        Dim strSslAuthCertFilePasswd As String          ' 秘密鍵パスワード
        Dim intOrcaPaNoKeta As Integer                  ' 患者番号の桁数
        Dim bolOpLinkGetPatientFlag As Boolean          ' 患者情報の自動連携
        ''' <summary>
        ''' The watcher multiplies this by 1000 to get its timer interval. A zero or negative value
        ''' keeps the timer's current interval.
        ''' </summary>
        Dim intWatchingDataApiSec As Integer            ' データの監視間隔(秒)
        Dim intApiTimeoutSec As Integer                 ' タイムアウト秒数
        Dim intOpApiEventWatchingSec As Integer         ' イベント監視間隔(秒)
        Dim bolOpApiEventOpExNotCmdContinueFlag As Boolean ' 受信したイベントを連続で処理しない
    End Structure

    Public Structure tpORCA_LINK_OPTION
        Dim strBellatraSvrHostUrl As String             ' AHISサーバーURL
        Dim intBellatraSvrLinkMode As Integer           ' AHISとの連携方法
        ''' <summary>
        ''' The watcher parses this with CDate and sends it as the start of the updated-patient
        ''' range.
        ''' </summary>
        Dim strLinkStartDate As String                  ' 連携の開始日
        Dim udtOrcaApiConfig As tpORCA_API_CONFIG
    End Structure

    '******************************************************************************
    '　機能：メイン処理
    '　引数：なし
    '　返値：なし
    '******************************************************************************
    Public Sub Main()
        On Error GoTo ERR_HANDLER

        ' 多重起動チェック
        If System.Diagnostics.Process.GetProcessesByName _
            (System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
            ' No message loop is running yet, so Main just returns after this and the process
            ' ends.
            Application.Exit()
        Else
            ' A missing key gives Nothing, which falls back to the constant. A key that is present
            ' is used as it is.
            bellatraOrcaLinkPath = If(System.Configuration.ConfigurationManager.AppSettings("BELLATRA_ORCA_LINK_FOLDER_PATH"), cnBELLATRA_ORCA_LINK_FOLDER_PATH)
            bellatraDownloadFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Downloads"

            ' Form生成(タスクトレイ常駐)
            Application.Run(New Frm_Main)
        End If
        Exit Sub

        ' err hundler
ERR_HANDLER:
        ' エラーログ表示
        ShowMsg_OnError(Err.Number, Err.Description, "Main")
        End

    End Sub

    '******************************************************************************
    '　機能：指定秒数の待機
    '　引数：intSec     [I/ ]:待機秒数
    '　返値：なし
    '******************************************************************************
    Public Sub Pause_Run(intSec As Integer)
        On Error GoTo ERR_HANDLER

        ' For example, 5 gives a 5000 ms sleep that blocks the calling thread. A negative count
        ' makes Sleep throw, and the error is shown.
        System.Threading.Thread.Sleep(intSec * 1000)
        Exit Sub

ERR_HANDLER:
        ShowMsg_OnError(Err.Number, Err.Description, "Pause_Run")
    End Sub

    '******************************************************************************
    '　機能：エラー発生時の処理
    '  引数：intErNo    [I/ ]:エラー番号
    '  　　：strErText  [I/ ]:エラーテキスト
    '  　　：strErrEvtName  [I/ ]:エラー発生場所
    '　返値：なし
    '******************************************************************************
    Public Function ShowMsg_OnError(intErNo As Integer, strErText As String, strErrEvtName As String) As Integer
        ' A failure while showing the box lands on the empty handler and returns 0, so error
        ' reporting cannot loop on itself.
        On Error GoTo ERR_HANDLER

        ' Chr(13) puts the number, the text and the place on separate lines. The return value is
        ' the button that was pressed.
        ShowMsg_OnError = MsgBox("エラー番号：" & intErNo & Chr(13) & "エラー内容：" & strErText _
                                 & Chr(13) & "エラー箇所：" & strErrEvtName, MsgBoxStyle.Exclamation, "予期しないエラー(ObneBex)")

        Exit Function

ERR_HANDLER:
    End Function

End Module
