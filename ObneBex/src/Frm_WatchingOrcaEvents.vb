''' <summary>
''' Hidden form that Frm_Main.chkStartWatchingOrcaEvents shows beside the port and folder links. Every
''' データの監視間隔(秒) it asks ORCA for the patients updated since the link start date, when
''' 患者情報の自動連携 is on, and logs the call.
''' </summary>
Public Class Frm_WatchingOrcaEvents
    ''' <summary>
    ''' The request client and the ORCA XML helper are kept for the form's lifetime and reused on
    ''' every tick.
    ''' </summary>
    Private clsReqOrcaApi As New Cls_RequestOrcaApi
    Private clsOrcaWebApi As New Cls_OrcaWebApi

    Private Sub Frm_WatchingOrcaEvents_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '
        On Error GoTo Frm_WatchingOrcaEvents_Load_Err
        '
        With udtOrcaLinkOption.udtOrcaApiConfig
            ' For example, 30 seconds gives 30000 ms. A zero or negative setting leaves the timer
            ' at the interval it already has.
            If .intWatchingDataApiSec > 0 Then
                Tmr_WatchingOrcaEvents.Interval = 1000 * .intWatchingDataApiSec
            End If
        End With
        ' The timer starts only here, so an error while setting the interval leaves polling off.
        Tmr_WatchingOrcaEvents.Enabled = True
        '
        Exit Sub
Frm_WatchingOrcaEvents_Load_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "Frm_WatchingOrcaEvents_Load")
        '
    End Sub

    ''' <summary>
    ''' The errors of this handler end at the label with no message, and the timer stays enabled for
    ''' the next tick.
    ''' </summary>
    Private Sub Tmr_WatchingOrcaEvents_Tick(sender As Object, e As EventArgs) Handles Tmr_WatchingOrcaEvents.Tick
        '
        On Error GoTo Tmr_WatchingOrcaEvents_Tick_Err
        '
        If bellatraOrcaLinkStopFlag Then
            ' While the link is paused, each tick does nothing, and no log entry is made.
            Exit Sub
        End If
        '
        If udtOrcaLinkOption.udtOrcaApiConfig.bolOpLinkGetPatientFlag = False Then
            Exit Sub
        End If
        '
        Call RequestOrca_UpdatePatientList()
        '
Tmr_WatchingOrcaEvents_Tick_Err:
        '
        '
    End Sub

    '******************************************************************************
    '　機能：連携の開始日以降に更新された患者一覧をORCAから取得し、連携ログに記録する
    '　引数：なし
    '　返値：True:処理済み
    '******************************************************************************
    Private Function RequestOrca_UpdatePatientList() As Boolean
        '
        On Error GoTo RequestOrca_UpdatePatientList_Err
        '
        Const cnREQ_TYPE_PATIENT_LIST As Integer = 105   ' 患者一覧の取得
        '
        Dim apiCmdUrl As String
        Dim apiCmdOpt As String
        Dim apiPostData As String
        Dim apiResultStr As String
        Dim apiRetCode As Integer
        Dim bolLinkStatus As Boolean
        Dim opLogIdx As Long
        Dim dteStatUpDateTime As Date
        '
        '
        apiCmdOpt = "?class=01"
        ' The time is taken before the request, so the log records when the call started rather
        ' than when it ended.
        dteStatUpDateTime = Now
        '
        With clsOrcaWebApi
            ' The item data is cleared first so that values left by an earlier request cannot leak
            ' into this request body.
            Call .Clear_XmlItemData()
            ' CDate throws if the saved start date is not a date. The error handler then returns
            ' False before any log entry is made.
            .dtXmlItemData(.Get_XmlItemNameToItemId("Base_StartDate")) = Format(CDate(udtOrcaLinkOption.strLinkStartDate), "yyyy-MM-dd")
            .dtXmlItemData(.Get_XmlItemNameToItemId("Base_EndDate")) = Format(Now, "yyyy-MM-dd")
            ' The request body and the URL both come from the same request type 105, so they
            ' always belong together.
            apiPostData = .Create_PostRequestXml(cnREQ_TYPE_PATIENT_LIST)
            apiCmdUrl = .Get_ApiRequestTypeToApiUrl(cnREQ_TYPE_PATIENT_LIST)
        End With
        '
        With clsOrcaLinkLogs
            ' The log entry is reserved and marked as waiting before the call. It is completed
            ' below once the result is known.
            opLogIdx = .Get_NewLogIdx()
            '
            clsOrcaLinkLogs(opLogIdx) = 2
            .dtLog_ApiMethodStatus(opLogIdx) = eApiMethodStatus.WebApiStandBy
            .dtLog_ApiReqType(opLogIdx) = cnREQ_TYPE_PATIENT_LIST
            .dtLog_ApiMethod(opLogIdx) = "POST"
            .dtLog_ApiCmdUrl(opLogIdx) = apiCmdUrl
            .dtLog_ApiCmdOpt(opLogIdx) = apiCmdOpt
            .dtLog_ApiPostData(opLogIdx) = apiPostData
            '
        End With
        '
        With clsReqOrcaApi
            ' Wait blocks until the POST finishes, so the flags and data read below belong to this
            ' request.
            Call .RequestApi_PostMethod(.Get_RequestApiEntryUrl(apiCmdUrl), apiCmdOpt, apiPostData).Wait()
            '
            bolLinkStatus = True
            ' Either a thrown exception or any status other than the text "200" counts as a failed
            ' link.
            If .pmReqestExpErrFlag = True Then
                bolLinkStatus = False
            End If
            '
            If .pmReqestStatusCode <> "200" Then
                bolLinkStatus = False
            End If
            '
            apiRetCode = 1 '成功
            '
            If bolLinkStatus = True Then
                apiResultStr = .pmReqestApiResultData
            Else
                ' When the call fails, code 11 and a generated error XML take the place of the
                ' response, so the loader and the log still get XML on both paths.
                apiRetCode = 11 '失敗
                apiResultStr = clsOrcaWebApi.CreateXmlData_ErrMessage(cnREQ_TYPE_PATIENT_LIST, apiRetCode)
            End If
            '
        End With
        '
        Call clsOrcaWebApi.LoadXmlFile_ApiGetData(cnREQ_TYPE_PATIENT_LIST, apiResultStr)
        '
        With clsOrcaLinkLogs
            ' The log status is mapped from code 1 or code 11.
            .dtLog_ApiMethodStatus(opLogIdx) = .Get_OrcaApiRetCodeToApiMethodStatus(apiRetCode)
            .dtLog_ApiResultData(opLogIdx) = apiResultStr
            .dtLog_ApiUpDateTime(opLogIdx) = dteStatUpDateTime
            '
        End With
        '
        RequestOrca_UpdatePatientList = True
        ' This function returns True only if every step ran. An error jumps past this point, and
        ' the log entry can then stay in its waiting state.
        Exit Function
RequestOrca_UpdatePatientList_Err:
        '
        '
    End Function

End Class
