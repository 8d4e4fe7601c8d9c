''' <summary>
''' Shows the link logs held by clsOrcaLinkLogs in a topmost window placed at the bottom right of
''' the working area, colouring each row by API status. On load the form positions itself, builds
''' the seven column headers from enLOG_STATUS_LIST_COL, builds the list once unconditionally and
''' only then starts Tmr_Refresh. Each tick calls CreateList_LogStatus(False), which copies every
''' log into a local array. It rebuilds the rows only when some log's update time is later than
''' datLlsLastCreateListDateTime, the time of the last build. Resizing the form keeps the list sized
''' to it.
''' </summary>
Public Class Frm_LinkLogStatus

    '-- 連携ログステータス一覧
    Private Enum enLOG_STATUS_LIST_COL As Integer
        cNO = 0                 '-- No
        cLOG_METHOD_TYPE        '-- 処理種別
        cLOG_STATUS             '-- 状況
        cLOG_REQ_TYPE           '-- API種別
        cLOG_PATIENT_ID         '-- 患者ID
        cLOG_MESSAGE            '-- 処理内容
        cUP_DATETIME            '-- 処理日時
        ''' <summary>
        ''' Alias of the last column and the upper bound of the loop in Init_ListHeader; a column
        ''' added after cUP_DATETIME needs this alias moved as well.
        ''' </summary>
        cMAX_INDEX = cUP_DATETIME
    End Enum
    ''' <summary>
    ''' Only the first 250 logs, in the order Cls_LinkLogs indexes them, become rows.
    ''' </summary>
    Public Const cnLLS_STATUS_LIST_LOGS_MAX_DATA_COUNT As Integer = 250 '-- ログリストの最大表示件数
    ''' <summary>
    ''' Snapshot of one log, taken in the first pass of CreateList_LogStatus and read back in its
    ''' second pass.
    ''' </summary>
    Private Structure tpLOG_STATUS_DATA
        Dim intLogMethodType As Integer           '-- ログ処理種別
        Dim strMethodTypeName As String           '-- ログ処理種別名称
        Dim intApiMethodStatus As Integer         '-- 処理状況（Entity:FlgSts)
        Dim strApiMethodStatusName As String      '-- 処理状況名称
        Dim intApiReqType As Integer              '-- リクエスト種別（Entity:ReqTp）
        Dim strApiReqTypeName As String           '-- リクエスト種別名称
        Dim intApiStatusCode As Integer           '-- ステータスコード（Entity:StsCd)
        Dim datApiUpDateTime As DateTime          '-- APIリクエスト結果更新日時
        Dim strApiResultCode As String            '-- ORCA-API（get）戻り値（Ret_Code)
        Dim strApiResultMessage As String         '-- ORCA-API（get）戻り値（Msg)
        Dim strApiResultData As String            '-- ORCA-API（get）戻り値（Data)
        Dim strLogErrMsgText As String            '-- ログエラーメッセージテキスト
        Dim strApiPaNo As String                  '-- 対象患者ID
        Dim strApiPaName As String                '-- 対象患者氏名
    End Structure

    ''' <summary>
    ''' Time of the last list build; a log whose update time is later than this triggers a rebuild
    ''' on the next tick.
    ''' </summary>
    Private datLlsLastCreateListDateTime As DateTime = Now
    ''' <summary>
    ''' Names request types and parses each log's stored response data.
    ''' </summary>
    Private clsOrcaWebApi As New Cls_OrcaWebApi

    ''' <summary>
    ''' Order matters here: the headers must exist before the first build, and the timer is enabled
    ''' last, so no tick rebuilds the list before Load has. Errors end silently at the empty
    ''' LABEL_ERROR.
    ''' </summary>
    Private Sub Frm_LinkLogStatus_Load(sender As Object, e As EventArgs) _
                                       Handles MyBase.Load
        '-- フォーム初期処理 (Form Loadイベント)

        On Error GoTo LABEL_ERROR

        '-- フォーム表示位置設定
        Set_StartupFormPosition()

        '-- リストコントロール初期設定
        Init_ListHeader()

        '-- ログリスト作成（起動直後作成フラグON)
        CreateList_LogStatus(True)

        '-- フォームコントロールのサイズ合わせ
        Resize_FormControl()

        '-- 画面更新タイマーオン
        Tmr_Refresh.Enabled = True
        Exit Sub

LABEL_ERROR:

    End Sub

    Private Sub Set_StartupFormPosition()
        '-- フォーム表示位置を画面の右下に設定

        On Error GoTo LABEL_ERROR

        '-- フォーム下端にする
        Dim screenH As Integer = Screen.GetWorkingArea(Me).Height
        ' Example: a 1920 by 1040 working area and a 600 by 300 form place the form at (1320,
        ' 740).
        Dim screenW As Integer = Screen.GetWorkingArea(Me).Width
        Dim frmH As Integer = Me.Size.Height
        Dim frmW As Integer = Me.Size.Width
        '-- デスクトップの右下の座標を(X2, Y2)、
        '-- フォームの幅をFW, 高さをFHとし、(Y2 - FH)とする
        SetDesktopLocation(screenW - frmW, screenH - frmH)

        '-- フォームを最前面表示に設定
        Me.TopMost = True
        Exit Sub

LABEL_ERROR:

    End Sub

    ''' <summary>
    ''' Each ColumnHeader gets its text, width and alignment in the Select branch that matches its
    ''' enum value, after the old columns are cleared.
    ''' </summary>
    Private Sub Init_ListHeader()
        '-- リストコントロールのヘッダー初期設定

        On Error GoTo LABEL_ERROR

        '-- インデックス
        Dim ii As Integer = 0

        '-- カラムヘッダーの設定
        Dim clmnNo As New ColumnHeader
        Dim clmnLogMethodType As New ColumnHeader
        Dim clmnLogStatus As New ColumnHeader
        Dim clmnLogApiReqType As New ColumnHeader
        Dim clmnLogPaID As New ColumnHeader
        Dim clmnLogMessage As New ColumnHeader
        Dim clmnUpDateTime As New ColumnHeader

        '-- カラムヘッダーの設定
        Lstv_LogStatus.Columns.Clear()

        '-- 各カラムの設定
        For ii = 0 To enLOG_STATUS_LIST_COL.cMAX_INDEX
            Select Case ii
                Case enLOG_STATUS_LIST_COL.cNO
                    clmnNo.Text = "No"
                    clmnNo.Width = 50
                    clmnNo.TextAlign = HorizontalAlignment.Right

                Case enLOG_STATUS_LIST_COL.cLOG_METHOD_TYPE
                    clmnLogMethodType.Text = "処理種別"
                    clmnLogMethodType.Width = 100
                    clmnLogMethodType.TextAlign = HorizontalAlignment.Center

                Case enLOG_STATUS_LIST_COL.cLOG_STATUS
                    clmnLogStatus.Text = "状況"
                    clmnLogStatus.Width = 70
                    clmnLogStatus.TextAlign = HorizontalAlignment.Center

                Case enLOG_STATUS_LIST_COL.cLOG_REQ_TYPE
                    clmnLogApiReqType.Text = "API種別"
                    clmnLogApiReqType.Width = 70
                    clmnLogApiReqType.TextAlign = HorizontalAlignment.Center

                Case enLOG_STATUS_LIST_COL.cLOG_PATIENT_ID
                    clmnLogPaID.Text = "患者ID"
                    clmnLogPaID.Width = 70
                    clmnLogPaID.TextAlign = HorizontalAlignment.Center

                Case enLOG_STATUS_LIST_COL.cLOG_MESSAGE
                    clmnLogMessage.Text = "処理内容"
                    clmnLogMessage.Width = 350

                Case enLOG_STATUS_LIST_COL.cUP_DATETIME
                    clmnUpDateTime.Text = "処理日時"
                    clmnUpDateTime.Width = 150

            End Select
        Next

        ' Array order decides display order; it follows enLOG_STATUS_LIST_COL, so the seven values
        ' of each row built in CreateList_LogStatus land under the right headers.
        Dim columnHeaderCollection() As ColumnHeader = {clmnNo,
                                                        clmnLogMethodType,
                                                        clmnLogStatus,
                                                        clmnLogApiReqType,
                                                        clmnLogPaID,
                                                        clmnLogMessage,
                                                        clmnUpDateTime}

        '-- project listviewcontorlの列項目を設定
        Lstv_LogStatus.Columns.AddRange(columnHeaderCollection)

        Exit Sub

LABEL_ERROR:
        ShowMsg_OnError(Err.Number, Err.Description, "Init_ListHeader")
    End Sub

    ''' <summary>
    ''' Sizes the list 30 pixels narrower and 60 pixels shorter than the form's outer size, which
    ''' includes borders and the title bar.
    ''' </summary>
    Private Sub Resize_FormControl()
        '-- 一覧のサイズをフォームのサイズに合わせる

        On Error GoTo LABEL_ERROR

        With Lstv_LogStatus
            .Width = Me.Width - 30
            .Height = Me.Height - 60
        End With

LABEL_ERROR:

    End Sub

    ''' <summary>
    ''' Runs on every size change, so the list follows the form.
    ''' </summary>
    Private Sub Frm_LinkLogStatus_Resize(sender As Object, e As EventArgs) _
                                         Handles MyBase.Resize
        '-- フォームのサイズ変更イベント

        On Error GoTo LABEL_ERROR

        '-- フォームコントロールのサイズに合わせる
        Resize_FormControl()

LABEL_ERROR:

    End Sub

    ''' <summary>
    ''' Builds the list in two passes. The first reads every log into LogStatusListAry and notes
    ''' whether any update time is later than the last build; without such a log and outside Load,
    ''' it returns False and leaves the rows as they are. The second clears the list and turns at
    ''' most 250 snapshots into rows, reparsing each stored response through clsOrcaWebApi. Returns
    ''' True after a rebuild.
    ''' </summary>
    Private Function CreateList_LogStatus(bolFmLoadFlag As Boolean) As Boolean
        '-- ログステータス一覧画面を作成

        On Error GoTo LABEL_ERROR

        Dim ii As Integer = 0            '-- インデックス
        Dim lngLogCount As Long = 0      '-- ログリストから取得したログデータ件数
        Dim intLogId As Integer = 0
        Dim strLogName As String = ""

        Dim intLogApiMethod As Integer = 0
        Dim strLogApiName As String = ""
        Dim intLogApiReqType As Integer = 0
        Dim strLogApiReqName As String = ""
        Dim intLogApiStatusCode As Integer = 0
        Dim datLogUpDateTime As DateTime = Now
        Dim strApiRecResult As String = ""
        Dim strApiRecResultMessage As String = ""
        Dim strApiRecResultData As String = ""

        Dim intOrcaApiResultCode As Integer = 0       '-- ORCA-API（get）戻り値（Code)
        Dim strOrcaApiResultMsg As String = ""        '-- ORCA-API（get）戻り値（Msg)

        Dim strLogErrMsgText As String = ""          '-- ログエラーメッセージテキスト

        Dim strPaNo As String = ""          '-- 対象患者ID
        Dim strPaName As String = ""        '-- 対象患者名

        Dim ColorBgLogStatus As Color = Color.White
        Dim strLogMessage As String = ""
        Dim strLogUpDateTime As String = ""
        Dim strLogMessageNo As String = ""
        Dim bolLogUpFlag As Boolean = False      '-- ログが追加更新されたフラグ

        ' Room for 100000 logs, allocated on every call; a larger log count raises an out-of-range
        ' error that ends in LABEL_ERROR.
        Dim LogStatusListAry(0 To 100000 - 1) As tpLOG_STATUS_DATA

        ' Local reference to the shared log store; setting it to Nothing later clears only this
        ' reference.
        Dim clsLinkLogs As Cls_LinkLogs = clsOrcaLinkLogs

        '-- ログ件数を取得
        lngLogCount = clsLinkLogs.Get_LinkLogDataCount

        '-- 全てのログ情報を取得してステータスリストを更新
        For ii = 0 To lngLogCount - 1

            '-- ログリストから処理種別とログデータテーブルポインター数を取得
            intLogId = clsLinkLogs(ii)
            ' clsLinkLogs(ii), read just above, is the method type; it and every dtLog_ member are
            ' read at the same position ii.
            intLogApiMethod = clsLinkLogs.dtLog_ApiMethodStatus(ii)

            '-- 処理種別からメソッド種別を取得
            strLogName = clsLinkLogs.Get_LogMethodTypeToTypeName(intLogId)

            '-- メソッド種別からAPIのステータスを取得
            strLogApiName = clsLinkLogs.Get_ApiMethodStatusCodeToName(intLogApiMethod)
            intLogApiReqType = clsLinkLogs.dtLog_ApiReqType(ii)

            '-- ステータスコードからリクエストタイプ名称を取得
            strLogApiReqName = clsOrcaWebApi.Get_ApiRequestTypeToName(intLogApiReqType)

            '-- 処理データテーブルから結果データを取得
            intLogApiStatusCode = clsLinkLogs.dtLog_ApiStatusCode(ii)
            datLogUpDateTime = clsLinkLogs.dtLog_ApiUpDateTime(ii)
            strApiRecResult = clsLinkLogs.dtLog_ApiResultCode(ii)
            strApiRecResultMessage = clsLinkLogs.dtLog_ApiResultMessage(ii)
            strApiRecResultData = clsLinkLogs.dtLog_ApiResultData(ii)

            strLogErrMsgText = clsLinkLogs.dtLog_ErrMsgText(ii)
            strPaNo = clsLinkLogs.dtLog_PaNo(ii)
            strPaName = clsLinkLogs.dtLog_PaName(ii)

            With LogStatusListAry(ii)
                .intLogMethodType = intLogId
                .strMethodTypeName = strLogName
                .intApiMethodStatus = intLogApiMethod
                .strApiMethodStatusName = strLogApiName
                .intApiReqType = intLogApiReqType
                .strApiReqTypeName = strLogApiReqName
                .intApiStatusCode = intLogApiStatusCode
                .datApiUpDateTime = datLogUpDateTime
                .strApiResultCode = strApiRecResult
                .strApiResultMessage = strApiRecResultMessage
                .strApiResultData = strApiRecResultData
                .strApiPaNo = strPaNo
                .strApiPaName = strPaName
                .strLogErrMsgText = strLogErrMsgText
            End With


            ' The comparison is strict, so a log stamped exactly at the last build time does not
            ' trigger a rebuild.
            If datLogUpDateTime > datLlsLastCreateListDateTime Then
                bolLogUpFlag = True
            End If

        Next

        clsLinkLogs = Nothing

        ' On Load, with bolFmLoadFlag True, the list is always built; on timer ticks it is built
        ' only when a newer log was seen.
        If (Not bolFmLoadFlag) And (Not bolLogUpFlag) Then
            Return False
        End If

        ' Rows are rebuilt from scratch rather than appended to, so each build reflects the
        ' current log store.
        Lstv_LogStatus.Items.Clear()

        '-- 一覧作成日時を記録
        datLlsLastCreateListDateTime = Now

        '-- 処理日時の降順データを作成
        For ii = 0 To lngLogCount - 1

            ' Logs past 250 still count in the rebuild decision but are not displayed.
            If ii >= cnLLS_STATUS_LIST_LOGS_MAX_DATA_COUNT Then
                Exit For
            End If
            With LogStatusListAry(ii)
                intLogId = .intLogMethodType
                strLogName = .strMethodTypeName
                intLogApiMethod = .intApiMethodStatus
                strLogApiName = .strApiMethodStatusName
                intLogApiReqType = .intApiReqType
                strLogApiReqName = .strApiReqTypeName
                intLogApiStatusCode = .intApiStatusCode
                datLogUpDateTime = .datApiUpDateTime
                strApiRecResult = .strApiResultCode
                strApiRecResultMessage = .strApiResultMessage
                strApiRecResultData = .strApiResultData
                strPaNo = .strApiPaNo
                strPaName = .strApiPaName
                strLogErrMsgText = .strLogErrMsgText
            End With

            ' The stored result code is replaced by the parse result, and an empty result marks
            ' the read as failed.
            With clsOrcaWebApi
                '-- ログに記録されたレスポンスコードからORCA-API応答
                strApiRecResult = .LoadXmlFile_ApiGetData(intLogApiReqType, strApiRecResultData)
                If strApiRecResult = "" Then
                    strLogErrMsgText = "ORCA API接続結果の取得に失敗しました"
                End If
                intOrcaApiResultCode = .pmApiGetErrCode
                strOrcaApiResultMsg = .pmApiGetErrMsg

                ' A nonzero API error code overrides the logged status with WebApiError, which
                ' changes both the row colour and the message chosen below.
                If intOrcaApiResultCode <> 0 Then
                    strLogErrMsgText = strOrcaApiResultMsg
                    intLogApiMethod = eApiMethodStatus.WebApiError
                End If

                ' The patient ID and message shown are the ones the parsed response exposes, not
                ' those stored with the log.
                strPaNo = .dtResponseXml_ItemData(101)
                strApiRecResultMessage = .dtResponseXml_ItemData(2)
            End With

            '-- ステータス毎の表示色とエラーメッセージを設定
            ColorBgLogStatus = Color.White
            ' WebApiFinish gives gray, WebApiInProc pink and WebApiError yellow; any other status
            ' keeps white.
            Select Case intLogApiMethod
                Case eApiMethodStatus.WebApiFinish
                    ColorBgLogStatus = Color.LightGray
                Case eApiMethodStatus.WebApiInProc
                    ColorBgLogStatus = Color.LightPink
                Case eApiMethodStatus.WebApiError
                    ColorBgLogStatus = Color.LightYellow
            End Select

            strLogMessage = ""

            '-- ステータス毎のログ表示メッセージ作成
            '-- ヘルスカウント送信作成のみログのエラーメッセージを書き込み：それ以外は送受信メッセージを組み込む
            If intLogId = enMethodType.enSendHealthCount Then
                ' Health-count logs show strLogErrMsgText only when their status code is 9;
                ' otherwise their message cell stays empty.
                If intLogApiStatusCode = 9 Then
                    strLogMessage = strLogErrMsgText
                End If
            Else
                '-- ログメッセージの形式を作成
                Select Case intLogApiMethod
                    ' Other logs get a leading space plus the response message when finished, or
                    ' plus the error text on error; in-process and other statuses show an empty
                    ' message.
                    Case eApiMethodStatus.WebApiFinish
                        strLogMessage = strLogMessage & " " & strApiRecResultMessage

                    Case eApiMethodStatus.WebApiError
                        strLogMessage = strLogMessage & " " & strLogErrMsgText

                End Select

            End If

            ' Gives the month and day as two digits and the time in 24-hour form; no year is
            ' shown.
            strLogUpDateTime = Format(datLogUpDateTime, "MM月dd日 HH:mm:ss")
            ' The row number comes from the position: index 0 becomes 0001 and index 249 becomes
            ' 0250.
            strLogMessageNo = (ii + 1).ToString("0000")

            '-- リストの先頭に表示
            Dim lvi As New ListViewItem((New String() {strLogMessageNo,
                                              strLogName,
                                              strLogApiName,
                                              strLogApiReqName,
                                              strPaNo,
                                              strLogMessage,
                                              strLogUpDateTime}
                                              ))
            lvi.BackColor = ColorBgLogStatus
            Lstv_LogStatus.Items.Add(lvi)
        Next

        ' Sort applies the ListView's configured Sorting order or item sorter to the rebuilt rows.
        Lstv_LogStatus.Sort()

        Return True

' After reporting, the function ends without a Return and yields False.
LABEL_ERROR:

        ShowMsg_OnError(Err.Number, Err.Description, "CreateList_LogStatus")
    End Function

    ''' <summary>
    ''' Passing False means a rebuild happens only when a log newer than the last build exists; the
    ''' returned flag is ignored.
    ''' </summary>
    Private Sub Tmr_Refresh_Tick(sender As Object, e As EventArgs) _
                                 Handles Tmr_Refresh.Tick
        '-- 画面更新タイマー

        On Error GoTo LABEL_ERROR

        '-- ログ内容を更新
        CreateList_LogStatus(False)

LABEL_ERROR:

    End Sub

End Class
