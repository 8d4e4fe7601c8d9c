Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Holds the receive queue and the helper objects, reads the saved options on Load, then starts a
''' loopback UDP listener whose messages are queued and later run by a timer as API requests. In
''' link mode 1 a second timer also polls a download folder for command files. Results go to
''' clsOrcaLinkLogs and are uploaded as files to the configured host. bellatraOrcaLinkStopFlag is
''' raised while the options dialog or the patch check is open, so queued commands wait.
''' </summary>
Public Class Frm_Main
    ''' <summary>
    ''' Set by ReceiveCallback with each message and cleared only by tmrUdpCmdOld, which reads it
    ''' together with strManRcvCmdMsgText. The queue path in Tmr_UdpCmd_Tick does not read it.
    ''' </summary>
    Private bolManRcvCmdRunTmrStartFlag As Boolean
    ''' <summary>
    ''' Holds only the most recent message, since each new one overwrites it; the list below is what
    ''' keeps every message.
    ''' </summary>
    Private strManRcvCmdMsgText As String
    ''' <summary>
    ''' Filled by ReceiveCallback on a worker thread and drained by Tmr_UdpCmd_Tick. Both lock the
    ''' list itself around their changes, so any new code that changes it should take the same lock.
    ''' </summary>
    Private colCmdQueueEvents As Generic.List(Of String)
    ''' <summary>
    ''' Set at construction, again on Load, and after each folder scan in Check_OrcaLinkFileFolder.
    ''' </summary>
    Private datManLastFolderChkTime As Date
    ''' <summary>
    ''' Stays Nothing until Start_udpReceiveClient binds it on each startLink run.
    ''' </summary>
    Private udpRcvClient As UdpClient
    '
    Private clsFuncChar As Cls_FuncChar
    Private clsGetRegOption As Cls_GetRegistOption
    Private clsUdpRcvCmd As Cls_UdpRcvCmd
    Private clsReqOrcaApi As Cls_RequestOrcaApi
    Private clsOrcaWebApi As Cls_OrcaWebApi
    Private clsOrcaApiCmdFile As Cls_OrcaApiExpCmdFile
    Private clsUpdPatch As Cls_UpdatePatch

    ''' <summary>
    ''' The queue and all helpers are created before InitializeComponent, so they already exist when
    ''' any event handler of this form first runs.
    ''' </summary>
    Public Sub New()
        '
        bolManRcvCmdRunTmrStartFlag = False
        strManRcvCmdMsgText = ""
        colCmdQueueEvents = New Generic.List(Of String)
        datManLastFolderChkTime = Now
        '
        udpRcvClient = Nothing
        '
        clsFuncChar = New Cls_FuncChar
        clsGetRegOption = New Cls_GetRegistOption
        clsUdpRcvCmd = New Cls_UdpRcvCmd
        clsReqOrcaApi = New Cls_RequestOrcaApi
        clsOrcaWebApi = New Cls_OrcaWebApi
        clsOrcaApiCmdFile = New Cls_OrcaApiExpCmdFile
        clsUpdPatch = New Cls_UpdatePatch
        '
        InitializeComponent()
        '
    End Sub

    ''' <summary>
    ''' LoadRegData_Option must run before startLink, because startLink and everything it starts
    ''' read udtOrcaLinkOption. Both calls report their own errors, so this handler catches only
    ''' failures outside them.
    ''' </summary>
    Private Sub Frm_Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '
        On Error GoTo Frm_Main_Load_Error
        '
        datManLastFolderChkTime = Now
        '
        Call LoadRegData_Option()
        ' With no host URL saved, startLink returns early, so a first run without options starts
        ' no listener and no timer.
        Call startLink()
        '
        Exit Sub
Frm_Main_Load_Error:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "Frm_Main_Load")
        '
    End Sub

    Private Sub MnuTool_Exit_Click(sender As Object, e As EventArgs) Handles MnuTool_Exit.Click
        '
        On Error GoTo MnuTool_Exit_Click_Err
        '
        '
        Application.Exit()
        '
        Exit Sub
MnuTool_Exit_Click_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "MnuTool_Exit_Click")
        '
    End Sub

    Private Sub MnuTool_Version_Click(sender As Object, e As EventArgs) Handles MnuTool_Version.Click
        '
        On Error GoTo MnuTool_Version_Click_Err
        '
        Frm_Version.Show()
        '
        Exit Sub
MnuTool_Version_Click_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "MnuTool_Version_Click")
        '
    End Sub

    ''' <summary>
    ''' Clears the link logs, then starts the UDP listener, the watcher form and, in link mode 1,
    ''' the folder timer. With an empty strBellatraSvrHostUrl it only offers the options dialog and
    ''' then returns, whatever the answer, so nothing is started on that call.
    ''' </summary>
    Private Sub startLink()
        '
        On Error GoTo startLink_Err
        '
        Dim bellatraOrcaLinkMode As Integer
        '
        '
        bellatraOrcaLinkMode = 0
        '
        Call clsOrcaLinkLogs.Clear_LinkLogs()
        '
        With udtOrcaLinkOption
            '
            If .strBellatraSvrHostUrl = "" Then
                If MsgBox("[オプション設定]を今すぐ設定しますか?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "確認メッセージ") = MsgBoxResult.Yes Then
                    Call OpenDialog_Option()
                End If
                '
                Exit Sub
            End If
            '
            bellatraOrcaLinkMode = .intBellatraSvrLinkMode
            '
        End With
        '
        Call Start_udpReceiveClient()
        Call chkStartWatchingOrcaEvents()
        '
        If bellatraOrcaLinkMode = 1 Then
            ' Mode 1 adds folder polling to the UDP path; for any other mode value this method
            ' leaves Tmr_ChkLinkFile alone.
            Tmr_ChkLinkFile.Enabled = True
        End If
        '
        Exit Sub
startLink_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "startLink")
        '
    End Sub

    ''' <summary>
    ''' Reads option slots 1 to 100 in order and copies into udtOrcaLinkOption each slot whose index
    ''' matches a tpORCA_REG_OPTION_ITEM_ID case; other slots are read and ignored. Most numeric
    ''' items fall back to a default when the text is not numeric, so "abc" for the API step gives
    ''' 10 seconds. An error ends the loop, and the later items keep their earlier values.
    ''' </summary>
    Private Sub LoadRegData_Option()
        '
        On Error GoTo LoadRegData_Option_Err
        '
        Dim strBuffData As String
        Dim intOptIdx As Integer
        '
        '
        strBuffData = ""
        '
        For intOptIdx = 1 To 100
            '
            strBuffData = clsGetRegOption.Get_OptionItemRegData(intOptIdx)
            '
            Select Case intOptIdx
                '
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_HOST_URL
                    udtOrcaLinkOption.strBellatraSvrHostUrl = strBuffData
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_LINK_MODE
                    With udtOrcaLinkOption
                        If IsNumeric(strBuffData) Then
                            .intBellatraSvrLinkMode = CInt(strBuffData)
                        Else
                            .intBellatraSvrLinkMode = 0
                        End If
                    End With
                    '
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_OPERA_TYPE
                    ' Non-numeric text leaves intOrcaOperationType unchanged, unlike the other
                    ' numeric items, which take a default.
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .intOrcaOperationType = CInt(strBuffData)
                        End If
                    End With
                ' Text that IsDate rejects, an empty value included, becomes today's date as
                ' yyyy/MM/dd text.
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_LINKSTARTDATE
                    With udtOrcaLinkOption
                        If IsDate(strBuffData) Then
                            .strLinkStartDate = strBuffData
                        Else
                            .strLinkStartDate = Format(Now, "yyyy/MM/dd")
                        End If
                    End With
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_SERV_ADDRESS
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaSvrAddress = strBuffData
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PORT_NO
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaPortNo = strBuffData
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_NAME
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaAuthUserName = strBuffData
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_SCRT
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaAuthUserPasswd = strBuffData
                    '
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_AUTH_FLG
                    ' Only numeric text that CInt rounds to 1, such as "1" or "1.4", turns SSL on;
                    ' "0", "2" or non-numeric text turns it off.
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .bolSslAuthMode = IIf(CInt(strBuffData) = 1, True, False)
                        Else
                            .bolSslAuthMode = False
                        End If
                    End With
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        ' The certificate file name and its password are stored only if
                        ' bolSslAuthMode is already True at this point in the loop. That depends
                        ' on OPT_SSL_AUTH_FLG having a lower index than these items; otherwise the
                        ' earlier values stay.
                        If .bolSslAuthMode Then
                            .strSslAuthCertFileName = strBuffData
                        End If
                    End With
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE_SCRT
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If .bolSslAuthMode Then
                            .strSslAuthCertFilePasswd = strBuffData
                        End If
                    End With
                    '
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PAT_NO_KETA
                    ' Non-numeric text gives a default of 5.
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .intOrcaPaNoKeta = CInt(strBuffData)
                        Else
                            .intOrcaPaNoKeta = 5
                        End If
                    End With
                    '
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUT_LINK_MODE
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .bolOpLinkGetPatientFlag = IIf(CInt(strBuffData) = 1, True, False)
                        Else
                            .bolOpLinkGetPatientFlag = False
                        End If
                    End With
                    '
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_LINK_STEP
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .intWatchingDataApiSec = CInt(strBuffData)
                        Else
                            .intWatchingDataApiSec = 10
                        End If
                    End With
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_TIMEOUT_SEC
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .intApiTimeoutSec = CInt(strBuffData)
                        Else
                            .intApiTimeoutSec = 30
                        End If
                    End With
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_WATCHING_BELLATRA_EVENT_STEP
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .intOpApiEventWatchingSec = CInt(strBuffData)
                        Else
                            .intOpApiEventWatchingSec = 1
                        End If
                    End With
                ' Read by Tmr_UdpCmd_Tick: when True, only one queued command runs per tick.
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_EVENT_API_CALL_EXNOT_CMD
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If IsNumeric(strBuffData) Then
                            .bolOpApiEventOpExNotCmdContinueFlag = IIf(CInt(strBuffData) = 1, True, False)
                        Else
                            .bolOpApiEventOpExNotCmdContinueFlag = False
                        End If
                    End With

            End Select
            '
        Next
        '
        Exit Sub
LoadRegData_Option_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "LoadRegData_Option")
        '
    End Sub

    ''' <summary>
    ''' Raises bellatraOrcaLinkStopFlag while the modal dialog is open, so Tmr_UdpCmd_Tick leaves
    ''' the queue alone until ShowDialog returns. ReceiveCallback does not check the flag, so
    ''' messages keep queuing and run once the flag is cleared. Both the normal exit and the error
    ''' exit clear it.
    ''' </summary>
    Private Sub OpenDialog_Option()
        '
        On Error GoTo OpenDialog_Option_Err
        '
        bellatraOrcaLinkStopFlag = True
        Frm_Option.ShowDialog()
        '
        bellatraOrcaLinkStopFlag = False
        '
        Exit Sub
OpenDialog_Option_Err:
        '
        bellatraOrcaLinkStopFlag = False
        Call ShowMsg_OnError(Err.Number, Err.Description, "OpenDialog_Option")
        '
    End Sub

    ''' <summary>
    ''' OpenDialog_Option handles its own errors, so this handler runs only if the call itself
    ''' fails; it clears the flag in the same way.
    ''' </summary>
    Private Sub MnuTool_Option_Click(sender As Object, e As EventArgs) Handles MnuTool_Option.Click
        '
        On Error GoTo MnuTool_Option_Click_Err
        '
        Call OpenDialog_Option()
        '
        Exit Sub
MnuTool_Option_Click_Err:
        '
        bellatraOrcaLinkStopFlag = False
        Call ShowMsg_OnError(Err.Number, Err.Description, "MnuTool_Option_Click")
        '
    End Sub

    ''' <summary>
    ''' Each call creates and shows a new Frm_WatchingOrcaEvents. Returns True after Show, or False
    ''' after the error report.
    ''' </summary>
    Public Function chkStartWatchingOrcaEvents() As Boolean
        '
        On Error GoTo chkStartWatchingOrcaEvents_Err
        '
        Dim frmDefObj As Frm_WatchingOrcaEvents
        '
        '
        frmDefObj = New Frm_WatchingOrcaEvents
        frmDefObj.Visible = False
        Call frmDefObj.Show()
        '
        chkStartWatchingOrcaEvents = True
        '
        Exit Function
chkStartWatchingOrcaEvents_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "chkStartWatchingOrcaEvents")
        Exit Function
        '
    End Function

    ''' <summary>
    ''' Sets the command timer interval from intOpApiEventWatchingSec and starts the timer, then
    ''' binds the listener and starts the first asynchronous receive. ReceiveCallback starts each
    ''' later receive.
    ''' </summary>
    Private Sub Start_udpReceiveClient()
        '
        On Error GoTo Start_udpReceiveClient_Err
        '
        Dim intWatchingDataApiSec As Integer
        Dim intPORT As Integer
        Dim objIpLocal As System.Net.IPEndPoint
        '
        '
        intWatchingDataApiSec = 0
        '
        intPORT = 12021 '受信用途ポート番号
        ' Bound to the loopback address, so only processes on this machine can send commands. If
        ' the port is taken, the UdpClient constructor fails and the error is reported; the timer
        ' is already running by then, so it only ever finds an empty queue.
        objIpLocal = New System.Net.IPEndPoint(System.Net.IPAddress.Loopback, intPORT)
        '
        With udtOrcaLinkOption.udtOrcaApiConfig
            intWatchingDataApiSec = .intOpApiEventWatchingSec
        End With
        '
        With Tmr_UdpCmd
            ' A value of 0 or less keeps the timer's current interval; 2 seconds gives 2000 ms.
            If intWatchingDataApiSec > 0 Then
                .Interval = 1000 * intWatchingDataApiSec
            End If
            .Enabled = True
        End With
        '
        '
        udpRcvClient = New System.Net.Sockets.UdpClient(objIpLocal)
        ' The client is passed as the state object, so the callback gets it back from AsyncState.
        udpRcvClient.BeginReceive(AddressOf ReceiveCallback, udpRcvClient)
        '
        Exit Sub
Start_udpReceiveClient_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "Start_udpReceiveClient")
        '
    End Sub

    ''' <summary>
    ''' Runs on a worker thread for each datagram. It decodes the bytes as UTF-8, records the text
    ''' as the latest message, appends it to the queue under the lock, then starts the next receive.
    ''' A SocketException, or the ObjectDisposedException raised once the client is closed, ends the
    ''' callback before the next receive starts, so this client gets no further messages.
    ''' </summary>
    Private Sub ReceiveCallback(ar As System.IAsyncResult)
        '
        Dim udpSock As UdpClient
        Dim ipEnd As System.Net.IPEndPoint
        Dim bufData() As Byte
        Dim strMsgBuff As String
        '
        '
        udpSock = CType(ar.AsyncState, UdpClient)
        '
        ipEnd = Nothing
        '
        Try
            bufData = udpSock.EndReceive(ar, ipEnd)
        Catch ex As System.Net.Sockets.SocketException
            Exit Sub
        Catch ex As ObjectDisposedException
            Exit Sub
        End Try
        '
        strMsgBuff = Encoding.UTF8.GetString(bufData)
        '
        bolManRcvCmdRunTmrStartFlag = True
        strManRcvCmdMsgText = strMsgBuff
        '
        SyncLock colCmdQueueEvents
            ' Each datagram becomes one queue entry; two identical messages give two entries.
            Call colCmdQueueEvents.Add(strManRcvCmdMsgText)
        End SyncLock
        '
        Call udpSock.BeginReceive(AddressOf ReceiveCallback, udpSock)
        '
    End Sub

    ''' <summary>
    ''' Drains the queue newest first, running each command through cmdRequestOrcaApi while it holds
    ''' the lock. A ReceiveCallback that tries to add meanwhile waits until the batch ends. Nothing
    ''' runs while bellatraOrcaLinkStopFlag is set. An error ends the tick with no report, and the
    ''' normal path also falls through to the label and ends.
    ''' </summary>
    Private Sub Tmr_UdpCmd_Tick(sender As Object, e As EventArgs) Handles Tmr_UdpCmd.Tick
        '
        On Error GoTo Tmr_UdpCmd_Tick_Err
        '
        Dim mancmdKeyID As String
        Dim bolCmdContinueFlag As Boolean
        Dim intQueueIdx As Integer
        '
        mancmdKeyID = ""
        bolCmdContinueFlag = False
        '
        If bellatraOrcaLinkStopFlag Then
            Exit Sub
        End If
        '
        If colCmdQueueEvents.Count = 0 Then
            Exit Sub
        End If
        '
        bolCmdContinueFlag = udtOrcaLinkOption.udtOrcaApiConfig.bolOpApiEventOpExNotCmdContinueFlag
        '
        SyncLock colCmdQueueEvents
            ' Walking from the end keeps the lower indices valid as items are removed; entries A,
            ' B, C run in the order C, B, A.
            For intQueueIdx = colCmdQueueEvents.Count - 1 To 0 Step -1
                '
                mancmdKeyID = colCmdQueueEvents(intQueueIdx)
                Call cmdRequestOrcaApi(mancmdKeyID)
                '
                Call colCmdQueueEvents.Remove(mancmdKeyID)
                '
                If bolCmdContinueFlag Then
                    Exit For
                End If
                '
            Next
        End SyncLock
        '
Tmr_UdpCmd_Tick_Err:
        '
        '
    End Sub

    ''' <summary>
    ''' Passes the single latest message to clsUdpRcvCmd.cmdLinkUdpClient_Receive and clears the
    ''' flag; errors end it with no report.
    ''' </summary>
    Private Sub tmrUdpCmdOld()
        '
        On Error GoTo tmrUdpCmdOld_Err
        '
        Dim rcvCmdstr As String
        '
        '
        rcvCmdstr = ""
        '
        If bolManRcvCmdRunTmrStartFlag Then
            bolManRcvCmdRunTmrStartFlag = False
            rcvCmdstr = strManRcvCmdMsgText
            Call clsUdpRcvCmd.cmdLinkUdpClient_Receive(rcvCmdstr)
        End If
        '
        Exit Sub
tmrUdpCmdOld_Err:
        '
        '
    End Sub

    ''' <summary>
    ''' Runs one received command text as an API call. It reads the parameters with Get_SetParamStr,
    ''' opens a log entry, sends GET or POST and waits for the reply, writes the result or an error
    ''' XML to a file, uploads that file, and stores the final status in the log. An empty input
    ''' returns False at once; True comes back only when every step runs without error.
    ''' </summary>
    Private Function cmdRequestOrcaApi(ByVal strRcvStr As String) As Boolean
        '
        On Error GoTo cmdRequestOrcaApi_Err
        '
        Dim bellatraSvrHostUrl As String
        '
        Dim taskueqid As String
        Dim apireqtype As String
        Dim apimethod As String
        Dim apicmdurl As String
        Dim apicmdopt As String
        Dim apipostdata As String
        Dim apixmlupfile As String
        Dim getxmlfileencode As String
        '
        Dim apiReqUrl As String
        Dim apiResultStr As String
        Dim apiRetCode As Integer
        Dim bellatraOrcaApiLinkMode As Integer
        '
        Dim opLogIdx As Long
        Dim opLinkFileStr As String
        Dim bolLinkStatus As Boolean
        '
        Dim intMethodStatus As Integer
        Dim dteStatUpDateTime As Date
        '
        '
        opLinkFileStr = ""
        bolLinkStatus = False
        intMethodStatus = 0
        dteStatUpDateTime = Now
        '
        If strRcvStr = "" Then
            Exit Function
        End If
        '
        With udtOrcaLinkOption
            bellatraSvrHostUrl = .strBellatraSvrHostUrl
            bellatraOrcaApiLinkMode = .intBellatraSvrLinkMode
            '
        End With
        '
        With clsUdpRcvCmd
            taskueqid = .Get_SetParamStr("taskueqid", strRcvStr)
            apireqtype = .Get_SetParamStr("apireqtype", strRcvStr)
            apimethod = .Get_SetParamStr("apimethod", strRcvStr)
            apicmdurl = .Get_SetParamStr("apicmdurl", strRcvStr)
            apicmdopt = .Get_SetParamStr("apicmdopt", strRcvStr)
            '
            apipostdata = .Get_SetParamStr("apipostdata", strRcvStr)
            ' In link mode 1 the body comes from xmlpostdata instead, replacing any apipostdata
            ' value.
            If bellatraOrcaApiLinkMode = 1 Then
                apipostdata = .Get_SetParamStr("xmlpostdata", strRcvStr)
            End If
            '
            apixmlupfile = .Get_SetParamStr("apixmlupfile", strRcvStr)
            getxmlfileencode = .Get_SetParamStr("getxmlfileencode", strRcvStr)
            '
        End With
        '
        With clsOrcaLinkLogs
            ' Every log write below, and the error handler, use this index.
            opLogIdx = .Get_NewLogIdx()
            '
            clsOrcaLinkLogs(opLogIdx) = 6
            .dtLog_ApiMethodStatus(opLogIdx) = eApiMethodStatus.WebApiStandBy
            .dtLog_ApiReqType(opLogIdx) = apireqtype
            .dtLog_ApiMethod(opLogIdx) = apimethod
            .dtLog_ApiCmdUrl(opLogIdx) = apicmdurl
            .dtLog_ApiCmdOpt(opLogIdx) = apicmdopt
            .dtLog_ApiPostData(opLogIdx) = apipostdata
            .dtLog_ApiXmlUpFile(opLogIdx) = apixmlupfile
            .dtLog_ApiGetXmlFileEncode(opLogIdx) = getxmlfileencode
            '
        End With
        '
        '
        With clsReqOrcaApi
            apiReqUrl = .Get_RequestApiEntryUrl(apicmdurl)
            '
            Select Case apimethod
                Case "GET"
                    ' Wait blocks until the request finishes, so commands run one at a time on the
                    ' caller's thread.
                    Call .RequestApi_GetMethod(apiReqUrl, apicmdopt).Wait()
                    '
                Case "POST"
                    Call .RequestApi_PostMethod(apiReqUrl, apicmdopt, apipostdata).Wait()
                    '
            End Select
            '
            bolLinkStatus = True
            ' Success needs both a cleared exception flag and status text that is exactly "200"; a
            ' 201 reply counts as a failure.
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
                ' A failed request is still exported and uploaded, as an error XML built from
                ' apireqtype and code 11.
                apiRetCode = 11 '失敗
                apiResultStr = clsOrcaWebApi.CreateXmlData_ErrMessage(apireqtype, apiRetCode)
            End If
            '
        End With
        '
        With clsReqOrcaApi
            ' An empty path back from ExportFile_GetXml is treated below as a failed export.
            opLinkFileStr = .ExportFile_GetXml(taskueqid, apiResultStr, getxmlfileencode)
            '
        End With
        '
        If opLinkFileStr <> "" Then
            ' Code 10 marks a failed export or upload and replaces both 1 and 11. A failed request
            ' whose error file also fails to upload is therefore logged as 10.
            If Upload_ToSvrFile(bellatraSvrHostUrl, opLinkFileStr, apixmlupfile) = False Then
                apiRetCode = 10
            End If
        Else
            apiRetCode = 10
        End If
        '
        With clsOrcaLinkLogs
            ' The return code is mapped to a method status and stored with the result text and the
            ' time taken when this method began.
            intMethodStatus = .Get_OrcaApiRetCodeToApiMethodStatus(apiRetCode)
            .dtLog_ApiMethodStatus(opLogIdx) = intMethodStatus
            .dtLog_ApiResultData(opLogIdx) = apiResultStr
            .dtLog_ApiUpDateTime(opLogIdx) = dteStatUpDateTime
            '
        End With
        '
        cmdRequestOrcaApi = True
        Exit Function
' The index check keeps the write within the log's existing entries.
cmdRequestOrcaApi_Err:
        '
        If opLogIdx < clsOrcaLinkLogs.Get_LinkLogDataCount() Then clsOrcaLinkLogs.dtLog_ApiMethodStatus(opLogIdx) = eApiMethodStatus.WebApiError
        '
    End Function

    ''' <summary>
    ''' Uploads a local file to the host URL plus "uploadfile.aspx?upfileurl=" plus the target.
    ''' Returns False, with no report, for an empty or missing file and after any error. Setting
    ''' ServicePointManager.ServerCertificateValidationCallback is process-wide, so it also applies
    ''' to every later HTTPS request in the process.
    ''' </summary>
    Private Function Upload_ToSvrFile(ByVal strPmSvrHostUrl As String, ByVal strPmUploadFile As String, ByVal strPmUpFileUrl As String) As Boolean
        '
        On Error GoTo Upload_ToSvrFile_Err
        '
        Dim svrFtpUrlFile As String
        Dim strQueryUrl As String
        '
        '
        If strPmUploadFile = "" Then
            Exit Function
        End If
        '
        If Dir(strPmUploadFile) = "" Then
            Exit Function
        End If
        '
        strQueryUrl = "?upfileurl=" & strPmUpFileUrl
        svrFtpUrlFile = strPmSvrHostUrl & "uploadfile.aspx" & strQueryUrl
        '
        'SSL証明書の検証を行う際の処理----
        System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf OnRemoteCertificateValidationCallback
        '----
        '
        My.Computer.Network.UploadFile(strPmUploadFile, svrFtpUrlFile)
        '
        Upload_ToSvrFile = True
        Exit Function
Upload_ToSvrFile_Err:
        '
    End Function

    ''' <summary>
    ''' Accepts a server certificate only when the handshake found no policy error, such as a name
    ''' mismatch or an untrusted chain.
    ''' </summary>
    Private Function OnRemoteCertificateValidationCallback(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        '
        'ここで証明書の検証を行う
        'sslPolicyErrorsは証明書に問題がある場合に設定される
        'ここでは、証明書に問題がない時に、Trueを返すようにしている
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    Private Sub MnuTool_LogStatus_Click(sender As Object, e As EventArgs) Handles MnuTool_LogStatus.Click
        '
        On Error GoTo MnuTool_LogStatus_Click_Err
        '
        Frm_LinkLogStatus.Show()
        '
        Exit Sub
MnuTool_LogStatus_Click_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "MnuTool_LogStatus_Click")
        '
    End Sub

    ''' <summary>
    ''' Raises bellatraOrcaLinkStopFlag for the whole check and prompt. Each way out clears it
    ''' again: no patch found, the No answer, the normal end and the error handler. The prompt shows
    ''' the version as "Ver." &amp; pmPatchVerNo &amp; "(" &amp; pmPatchUpDateTime &amp; ")".
    ''' </summary>
    Private Sub MnuTool_CheckUpdatePatch_Click(sender As Object, e As EventArgs) Handles MnuTool_CheckUpdatePatch.Click
        '
        On Error GoTo MnuTool_CheckUpdatePatch_Click_Err
        '
        Dim versionBuff As String
        '
        '
        versionBuff = ""
        '
        bellatraOrcaLinkStopFlag = True
        '
        With clsUpdPatch
            If .Check_NewUpdatePatch() = False Then
                bellatraOrcaLinkStopFlag = False
                Call MsgBox("新しい更新プログラムは見つかりませんでした", MsgBoxStyle.Exclamation, "エラーメッセージ")
                Exit Sub
            End If
            '
            versionBuff = "Ver." & .pmPatchVerNo & "(" & .pmPatchUpDateTime & ")"
            '
            If MsgBoxResult.No = MsgBox("[" & versionBuff & "]版の更新プログラムが見つかりました" & vbNewLine & "今すぐプログラムの更新を実行しますか?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "更新確認") Then
                bellatraOrcaLinkStopFlag = False
                Exit Sub
            End If
            '
            Call .UpdateStart_NewPatch()
            '
        End With
        '
        bellatraOrcaLinkStopFlag = False
        '
        Exit Sub
MnuTool_CheckUpdatePatch_Click_Err:
        '
        bellatraOrcaLinkStopFlag = False
        Call ShowMsg_OnError(Err.Number, Err.Description, "MnuTool_CheckUpdatePatch_Click")
        '
    End Sub

    ''' <summary>
    ''' Scans bellatraDownloadFolderPath for ORLINK2REQ_EXPAPICMD_*.txt files. A file whose import
    ''' returns 0 is renamed to .err, so later scans no longer match it. Any other result runs the
    ''' loaded commands and deletes the file. Returns the number of files run; an error ends the
    ''' scan and returns 0.
    ''' </summary>
    Private Function Check_BellatraLinkFile_OrcaApiExpCmd() As Integer
        '
        On Error GoTo Check_BellatraLinkFile_OrcaApiExpCmd_Err
        '
        Dim clsDirInfo As System.IO.DirectoryInfo
        Dim clsFiles() As System.IO.FileInfo
        Dim fileName As String
        '
        Dim fileFilter As String
        Dim intIdx As Integer
        Dim strTargetPathFile As String
        Dim strRenamePathFile As String
        Dim opCount As Integer
        '
        '
        clsDirInfo = New System.IO.DirectoryInfo(bellatraDownloadFolderPath)
        '
        fileName = ""
        opCount = 0
        '
        fileFilter = ""
        fileFilter = fileFilter & "ORLINK2REQ_EXPAPICMD_*.txt"
        '
        clsFiles = clsDirInfo.GetFiles(fileFilter)
        '
        For intIdx = 0 To clsFiles.Length - 1
            '
            fileName = clsFiles(intIdx).Name
            strTargetPathFile = bellatraDownloadFolderPath & "\" & fileName
            '
            If clsOrcaApiCmdFile.ImportFile_OrcaApiExpCmd(strTargetPathFile) = 0 Then
                ' Replace swaps every ".txt" in the full path, so C:\dl\ORLINK2REQ_EXPAPICMD_1.txt
                ' becomes C:\dl\ORLINK2REQ_EXPAPICMD_1.err. If that .err file already exists,
                ' Rename raises an error and the handler ends the scan.
                strRenamePathFile = clsFuncChar.Change_CharToChar(strTargetPathFile, ".txt", ".err")
                Call Rename(strTargetPathFile, strRenamePathFile)
                '
            Else
                ' Runs the commands just imported into clsOrcaApiCmdFile and blocks until all of
                ' them, with their pauses, are done.
                Call RequestOrca_ApiExpCmd()
                '
                If Dir(strTargetPathFile) <> "" Then
                    Call Kill(strTargetPathFile)
                End If
                '
                opCount = opCount + 1
            End If
            '
        Next
        '
        Check_BellatraLinkFile_OrcaApiExpCmd = opCount
        Exit Function
Check_BellatraLinkFile_OrcaApiExpCmd_Err:
        '
    End Function

    ''' <summary>
    ''' Runs the stored commands from slot 0 up to the first Nothing slot, at most 100, skipping
    ''' empty slots. Before each command after slot 0 it waits as long as opcmdtimmingsec asks.
    ''' Returns how many commands were handed to cmdRequestOrcaApi, whatever their outcome; an error
    ''' returns 0.
    ''' </summary>
    Public Function RequestOrca_ApiExpCmd() As Integer
        '
        On Error GoTo RequestOrca_ApiExpCmd_Err
        '
        Dim intExpCmdIdx As Integer
        Dim strExpCmdStr As String
        Dim opCount As Integer
        '
        Dim strOpCmdStr As String
        Dim strOpCmdStrTimming As String
        Dim intOpCmdTimming As Integer
        '
        '
        opCount = 0
        strOpCmdStrTimming = ""
        intOpCmdTimming = 0
        '
        For intExpCmdIdx = 0 To 99
            '
            strExpCmdStr = clsOrcaApiCmdFile(intExpCmdIdx)
            ' Is Nothing is tested first because VB treats Nothing = "" as True. In the reverse
            ' order the end marker would be skipped like an empty slot and would not end the loop.
            If strExpCmdStr Is Nothing Then
                Exit For
            End If
            If strExpCmdStr = "" Then
                Continue For
            End If
            '
            strOpCmdStr = strExpCmdStr
            strOpCmdStrTimming = clsUdpRcvCmd.Get_SetParamStr("opcmdtimmingsec", strOpCmdStr)
            '
            intOpCmdTimming = 0
            If IsNumeric(strOpCmdStrTimming) Then
                intOpCmdTimming = CInt(strOpCmdStrTimming)
            End If
            '
            If intExpCmdIdx > 0 And intOpCmdTimming > 0 Then
                Call Pause_Run(intOpCmdTimming)
            End If
            '
            Call cmdRequestOrcaApi(strOpCmdStr)
            '
            opCount = opCount + 1
            '
        Next
        '
        RequestOrca_ApiExpCmd = opCount
        Exit Function
RequestOrca_ApiExpCmd_Err:
        '
    End Function

    ''' <summary>
    ''' The check time is updated after each scan, since Check_BellatraLinkFile_OrcaApiExpCmd
    ''' handles its own errors.
    ''' </summary>
    Private Function Check_OrcaLinkFileFolder() As Integer
        '
        On Error GoTo Check_OrcaLinkFileFolder_Err
        '
        Dim intOpCount As Integer
        '
        '
        intOpCount = Check_BellatraLinkFile_OrcaApiExpCmd()
        '
        datManLastFolderChkTime = Now
        '
        Check_OrcaLinkFileFolder = intOpCount
        Exit Function
Check_OrcaLinkFileFolder_Err:
        '
        '
    End Function

    ''' <summary>
    ''' The whole scan, including each command's request and pauses, runs inside this tick; errors
    ''' end it with no report.
    ''' </summary>
    Private Sub Tmr_ChkLinkFile_Tick(sender As Object, e As EventArgs) Handles Tmr_ChkLinkFile.Tick
        '
        On Error GoTo Tmr_ChkLinkFile_Tick_Err
        '
        Call Check_OrcaLinkFileFolder()
        '
Tmr_ChkLinkFile_Tick_Err:
        '
        '
    End Sub
End Class
