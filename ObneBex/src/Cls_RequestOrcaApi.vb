' Builds request URLs for a remote XML API from the shared settings in
' udtOrcaLinkOption.udtOrcaApiConfig, sends GET or POST requests with Basic authentication and an
' optional client certificate, and can write XML text to a file in bellatraDownloadFolderPath.
' Callers normally pass the result of Get_RequestApiEntryUrl to RequestApi_GetMethod or
' RequestApi_PostMethod and await it. Both return an empty string. The outcome goes into the
' private udtClaReqResStatus, and callers read it through the pm properties. Each request clears
' that status first, so the properties reflect only the most recent call on this instance, and
' overlapping calls on one instance write into the same fields.
Imports System.Net.Http.Headers
Imports System.Net.Http
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Net

Public Class Cls_RequestOrcaApi

    ''' <summary>
    ''' Outcome of the last request. The status code is "200" on success or the server's code
    ''' otherwise, the exception flag and message are set only when a call throws, and the result
    ''' data holds the response body text.
    ''' </summary>
    Private Structure tpCLA_REQUEST_RESPONSE_STATUS
        Dim strStatusCode As String
        Dim strApiResultCode As String
        Dim strApiResultMessage As String
        Dim strApiResultData As String
        Dim strReasonPhrase As String
        Dim bolExpErrFlag As Boolean
        Dim strExpErrMsg As String
    End Structure

    Private udtClaReqResStatus As tpCLA_REQUEST_RESPONSE_STATUS

    '------------------------------------------------------------------------------------------------------
    ' creat                   :2020/11/17
    ' Purpose                 : [外部変数]　Public 宣言
    ' argument                :
    ' responce                :
    ' program medification    :
    '------------------------------------------------------------------------------------------------------
    '   メンバー変数公開(GET): AHISで実行したオトナカルテ呼出予約の実行結果
    Public Property pmReqestStatusCode() As String
        Get
            ' The getters and setters below read and write udtClaReqResStatus directly, so a value
            ' set by a caller stays until the next request clears it.
            Return udtClaReqResStatus.strStatusCode
        End Get
        Set(strData As String)
            udtClaReqResStatus.strStatusCode = strData
        End Set
    End Property
    '   メンバー変数公開(GET): 実行結果が例外エラーの場合 ＝True 
    Public Property pmReqestExpErrFlag() As Boolean
        Get
            Return udtClaReqResStatus.bolExpErrFlag
        End Get
        Set(bolData As Boolean)
            udtClaReqResStatus.bolExpErrFlag = bolData
        End Set
    End Property
    '   メンバー変数公開(GET): 例外エラーの場合のエラーメッセージ
    Public Property pmReqestExpErrMsg() As String
        Get
            Return udtClaReqResStatus.strExpErrMsg
        End Get
        Set(strData As String)
            udtClaReqResStatus.strExpErrMsg = strData
        End Set
    End Property
    '   メンバー変数公開(GET): オルナカルテAPI実行結果のXMLデータ（文字列型）
    Public Property pmReqestApiResultData() As String
        Get
            Return udtClaReqResStatus.strApiResultData
        End Get
        Set(strData As String)
            udtClaReqResStatus.strApiResultData = strData
        End Set
    End Property
    '------------------------------------------------------------------------------------------------------
    ' creat                   :2020/11/17
    ' Purpose                 : [クリア処理]　エラーステータス処理
    ' argument                :なし
    ' responce                :
    ' program medification    :
    '------------------------------------------------------------------------------------------------------
    Private Sub Clear_ReqestStatus()
        ' Resets every field that the request methods fill, so a failed call cannot leave the
        ' previous call's body or error message behind.
        On Error GoTo Err_back
        '
        With udtClaReqResStatus
            .strStatusCode = ""
            .strReasonPhrase = ""
            .bolExpErrFlag = False
            .strExpErrMsg = ""
            '
            .strApiResultCode = ""
            .strApiResultMessage = ""
            .strApiResultData = ""
        End With
Err_back:
        Exit Sub
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' Purpose                : ORCA API の接続先URLを組み立てて返す
    ' Parameter              : String    strApiCmdUrl    :データ取得するORCA操作XMLファンクション名
    '                                                    (パラメータ部は末尾 "/"有り)
    ' responce               : String                    :接続先URL
    ' program medification   : 
    '------------------------------------------------------------------------------------------------------
    Public Function Get_RequestApiEntryUrl(strApiCmdUrl As String) As String
        On Error GoTo Err_back
        '
        Dim strUrlPrefix As String
        Dim intUrlFormatType As Integer
        Dim strOrcaSvrAddress As String
        Dim strOrcaPortNo As String

        strUrlPrefix = "http://"
        intUrlFormatType = 0        ' URL接頭子区分
        strOrcaSvrAddress = ""
        strOrcaPortNo = ""

        With udtOrcaLinkOption.udtOrcaApiConfig
            intUrlFormatType = .intOrcaOperationType        ' オルカAPI動作区分
            strOrcaSvrAddress = .strOrcaSvrAddress          ' ORCA接続先(サーバー)ネームアドレス
            strOrcaPortNo = .strOrcaPortNo                  ' ORCA接続先(サーバー)使用ポート番号
        End With
        If intUrlFormatType = 2 Then
            strUrlPrefix = ""
        End If
        '
        Return strUrlPrefix & strOrcaSvrAddress & ":" & strOrcaPortNo & strApiCmdUrl
' If an error jumps here, no Return has run and the function yields Nothing instead of a URL.
Err_back:
        Exit Function
    End Function
    '------------------------------------------------------------------------
    ' Purpose    : ORCA側 POSTデータ(XML) ファイル取込から取込XMLファイル出力まで
    ' Param      :  In   Str     PmTaskUeqID         処理識別用ユニークコード
    '                    Str     PmPostXmlData       ORCA側 POSTデータ(XMLコード) 
    '            :  In   Str     strPmGetXmlFileEncode
    ' Return     : Str           PmResultFileTxt     取込XMLファイルのパス
    ' Description: 
    '------------------------------------------------------------------------
    Private clsFuncFile As New Cls_FuncFile
    ''' <summary>
    ''' Writes strXmlData to "AHORAPI" &amp; strPmTaskUeqID &amp; ".xml" in
    ''' bellatraDownloadFolderPath, so task ID "42" gives "...\AHORAPI42.xml". It returns that file
    ''' path on success but the bare folder path after any error, so callers can tell the two apart
    ''' by comparing the result with the folder.
    ''' </summary>
    Public Function ExportFile_GetXml(strPmTaskUeqID As String _
                                      , strXmlData As String _
                                      , strPmGetXmlFileEncode As String _
                                      ) As String
        On Error GoTo bye_bye

        Dim strExportFolderPath As String       ' 戻り値ファイルパス(変数)
        Dim strWorkFolderPath As String         ' ワークファイルパス(変数)
        Dim strGetXmlFileEncode As String       ' GETファイル文字コード(変数)
        Dim strWorkGetXmlFilepath As String     ' 取込XMLファイルパス(変数)
        Dim strWorkGetXmlFileEncode As String   ' 取込XMLファイルエンコード(内部変数)

        ' The folder comes from the shared bellatraDownloadFolderPath. It is also the value
        ' returned if anything below fails.
        strExportFolderPath = bellatraDownloadFolderPath
        strWorkFolderPath = strExportFolderPath

        strGetXmlFileEncode = strPmGetXmlFileEncode
        strWorkGetXmlFilepath = ""
        ' Shift_JIS is the default encoding. A non-empty strPmGetXmlFileEncode replaces it further
        ' down.
        strWorkGetXmlFileEncode = "shift_jis"

        '  オルナカルテへ取込XMLファイル名
        strWorkGetXmlFilepath = "AHORAPI" & strPmTaskUeqID & ".xml"
        strWorkGetXmlFilepath = strWorkFolderPath & "\" & strWorkGetXmlFilepath

        '  処理識別子付きファイル名の既存ファイルがあれば削除
        With clsFuncFile
            ' Any earlier file with the same task ID is removed first, so the written file holds
            ' only this call's XML.
            If .Find_FileName(strWorkGetXmlFilepath) <> "" Then
                .Delete_File(strWorkGetXmlFilepath)
            End If
        End With
        '
        '  オルナカルテ取込XMLファイル出力処理  
        '
        If strGetXmlFileEncode <> "" Then
            strWorkGetXmlFileEncode = strGetXmlFileEncode
        End If
        ' Encoding.GetEncoding throws for an unknown encoding name, which jumps to bye_bye and
        ' returns the folder path instead of a file path. False means an existing file would be
        ' overwritten rather than appended to.
        Dim wkSwLinkXml As New StreamWriter(strWorkGetXmlFilepath, False, System.Text.Encoding.GetEncoding(strWorkGetXmlFileEncode))
        wkSwLinkXml.Write(strXmlData)
        wkSwLinkXml.Close()
        '
        '   変換された取込XMLだるを返す
        strExportFolderPath = strWorkGetXmlFilepath
        ' 
bye_bye:
        ' Reached both after a successful write, with the file path, and after an error, with the
        ' folder path.
        ExportFile_GetXml = strExportFolderPath
        Exit Function

    End Function
    '------------------------------------------------------------------------------------------------------
    ' creat                  :2020/11/17
    ' Purpose                : Orca側から取得した操作コマンドのデータを返す
    ' review                 :2021/11/19
    ' argument               : String        strApiUrl　:データ取得するORCA操作XMLファンクション名(パラメータ部が無い)
    '                        : String        strUrlParam:データ取得するときのパラメーター
    ' responce               : String        strPostData取得したXMLデータ（戻り値
    ' program medification   : 
    '   追加　　2020年12月02日
    '------------------------------------------------------------------------------------------------------
    Private Function RequestOrcaApi_GetMethod_old(strApiUrl As String, strUrlParam As String) As String
        ' The request uses HttpWebRequest synchronously. On failure it sets the exception flag and
        ' message but does not clear the other status fields first.
        On Error GoTo Err_back
        '
        Dim strOrcaAuthUserName As String
        Dim strOrcaAuthUserPasswd As String
        Dim strSslAuthCertFileName As String
        Dim strSslAuthCertFilePasswd As String

        strOrcaAuthUserName = ""               ' ORCAライノ基本認証(ユーザー名)
        strOrcaAuthUserPasswd = ""                  ' ORCAライノ基本認証(パスワード）
        strSslAuthCertFileName = ""           ' ORCAライノSSL認証用クライアント証明書）
        strSslAuthCertFilePasswd = ""            ' ORCAライノSSL認証用クライアント証明書）
        ' Credentials and certificate settings are copied from the shared configuration each time
        ' the method runs.
        With udtOrcaLinkOption.udtOrcaApiConfig
            strOrcaAuthUserName = .strOrcaAuthUserName            ' ORCAライノ基本認証(ユーザー名)
            strOrcaAuthUserPasswd = .strOrcaAuthUserPasswd           ' ORCAライノ基本認証(パスワード）
            strSslAuthCertFileName = .strSslAuthCertFileName      ' ORCAライノSSL認証用クライアント証明書）
            strSslAuthCertFilePasswd = .strSslAuthCertFilePasswd      ' ORCAライノSSL認証用クライアント証明書）
        End With
        '
        Dim objHttpWebReq As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(strApiUrl & strUrlParam)

        With objHttpWebReq

            .Method = "GET"
            '----- Basic 認証情報をセット 
            .Credentials = New NetworkCredential(strOrcaAuthUserName, strOrcaAuthUserPasswd)
            ' A client certificate is attached only when a certificate file name is configured. It
            ' is loaded with its password into the machine key store.
            If strSslAuthCertFileName <> "" Then
                Dim objX509Cert As New X509Certificate2(strSslAuthCertFileName, strSslAuthCertFilePasswd, X509KeyStorageFlags.MachineKeySet)
                .ClientCertificates.Add(objX509Cert)
            End If
        End With

        ' GetResponse blocks until the server answers. A non-success HTTP status or a connection
        ' failure raises an error that jumps to Err_back.
        Dim objHttpWebRes As Net.HttpWebResponse = objHttpWebReq.GetResponse()
        Dim stmSendStream As Stream = objHttpWebRes.GetResponseStream()
        '
        Dim strRtResponseStr As String
        '　戻り文字列　初期は呼出し元に戻す
        RequestOrcaApi_GetMethod_old = ""
        '
        Dim wkSrLinkXml As New StreamReader(stmSendStream, System.Text.Encoding.UTF8)
        ' The body is decoded as UTF-8, whatever charset the response declares.
        strRtResponseStr = wkSrLinkXml.ReadToEnd()

        ' The request is aborted after the body has been read, and the reader, stream and response
        ' are then closed in that order.
        If Not IsNothing(objHttpWebReq) Then
            objHttpWebReq.Abort()
        End If
        '
        wkSrLinkXml.Close()
        stmSendStream.Close()
        objHttpWebRes.Close()
        '　戻り文字列　正常終了に戻す
        RequestOrcaApi_GetMethod_old = strRtResponseStr
        '
        Exit Function
' On error the return value is whatever had been assigned before the failure: Nothing if the
' failure came before the empty-string assignment.
Err_back:
        '
        ' 例外エラー発生処理
        '
        If Not IsNothing(objHttpWebReq) Then
            objHttpWebReq.Abort()
        End If
        With udtClaReqResStatus
            .bolExpErrFlag = True
            .strExpErrMsg = Err.Description
            ' Error number 5 is replaced by a fixed "cannot connect to server" message, and any
            ' other error keeps Err.Description.
            Select Case Err.Number
                Case 5
                    .strExpErrMsg = "サーバーに接続できません"
            End Select
        End With
        '   予期せぬ例外エラー終了として終える
        Exit Function
    End Function
    '------------------------------------------------------------------------------------------------------
    ' creat                  :2022/05/23
    ' Purpose                : Orca側から取得した操作コマンドのデータを返す
    ' review                 : 
    ' argument               : String        strApiUrl　:データ取得するORCA操作XMLファンクション名(パラメータ部が無い)
    '                        : String        strUrlParam:データ取得するときのパラメーター
    ' responce               : String        strPostData取得したXMLデータ（戻り値）
    ' program medification   : 
    '------------------------------------------------------------------------------------------------------
    Public Async Function RequestApi_GetMethod(strApiEntryUrl As String, strUrlParam As String) As Task(Of String)
        ' The method awaits an HTTP GET and stores the outcome in udtClaReqResStatus rather than
        ' returning it. Callers check pmReqestExpErrFlag, then pmReqestStatusCode, then read
        ' pmReqestApiResultData.
        Dim strOrcaAuthUserName As String
        Dim strOrcaAuthUserPasswd As String
        Dim strSslAuthCertFileName As String
        Dim strSslAuthCertFilePasswd As String
        Dim intApiTimeoutSec As Integer
        Dim uriApiCmdUrlTarget As Uri
        Dim HttpAuthEncode As String
        Dim HttpRes As HttpResponseMessage

        strOrcaAuthUserName = ""
        strOrcaAuthUserPasswd = ""
        strSslAuthCertFileName = ""
        strSslAuthCertFilePasswd = ""
        intApiTimeoutSec = 0

        With udtOrcaLinkOption
            strOrcaAuthUserName = .udtOrcaApiConfig.strOrcaAuthUserName         ' ORCAライノ基本認証(ユーザー名)
            strOrcaAuthUserPasswd = .udtOrcaApiConfig.strOrcaAuthUserPasswd         ' ORCAライノ基本認証(パスワード）
            strSslAuthCertFileName = .udtOrcaApiConfig.strSslAuthCertFileName     ' ORCAライノSSL認証用クライアント証明書）
            strSslAuthCertFilePasswd = .udtOrcaApiConfig.strSslAuthCertFilePasswd      ' ORCAライノSSL認証用クライアント証明書）
            ' The timeout comes from the configuration in seconds. HttpClient rejects a zero or
            ' negative timeout with an exception, which the Catch below records as an exception
            ' error.
            intApiTimeoutSec = .udtOrcaApiConfig.intApiTimeoutSec
        End With

        ' The parameter string is appended directly to the entry URL. New Uri throws for a
        ' malformed result, and because this happens outside the Try, the exception reaches the
        ' awaiting caller.
        uriApiCmdUrlTarget = New Uri(strApiEntryUrl & strUrlParam)

        ' This sets the process-wide protocol setting to TLS 1.2 only, which affects every later
        ' connection in the application, not just this request.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ' The status is cleared before any request work, so a failure below never reports data
        ' from an earlier call.
        Clear_ReqestStatus()

        HttpRes = Nothing
        Dim HttpReqHandle As New WebRequestHandler
        '----- SSL 認証用クライアント証明書をセット
        If strSslAuthCertFileName <> "" Then
            Dim objX509Cert As New X509Certificate2(strSslAuthCertFileName, strSslAuthCertFilePasswd, X509KeyStorageFlags.MachineKeySet)
            HttpReqHandle.ClientCertificates.Add(objX509Cert)
        End If

        ' A new client and handler are created for each call and disposed when the Using block
        ' ends. The handler carries the optional client certificate.
        Using HttpClient As New HttpClient(HttpReqHandle)
            '   通信不全時に接続せず例外終了するのを回避する
            Try
                '   要求タイムアウト秒数
                HttpClient.Timeout = TimeSpan.FromSeconds(intApiTimeoutSec)
                '----- Basic 認証情報をセット
                HttpAuthEncode = Convert.ToBase64String(Encoding.UTF8.GetBytes(String.Format("{0}:{1}", strOrcaAuthUserName, strOrcaAuthUserPasswd)))
                ' The Basic header is the Base64 of the UTF-8 text "user:password", and the Host
                ' header is set explicitly from the target URI.
                With HttpClient.DefaultRequestHeaders
                    .Authorization = New AuthenticationHeaderValue("Basic", HttpAuthEncode)
                    .Host = uriApiCmdUrlTarget.Host
                End With
                '   クエリ実行結果
                HttpRes = Await HttpClient.GetAsync(uriApiCmdUrlTarget).ConfigureAwait(False)
                If HttpRes.IsSuccessStatusCode = True Then
                    Dim HttpResContent As String = Await HttpRes.Content.ReadAsStringAsync
                    ' Any 2xx status is recorded as the text "200", not as the actual success
                    ' code.
                    udtClaReqResStatus.strStatusCode = "200"
                    ' An empty body leaves strApiResultData as the empty string set by the clear
                    ' step.
                    If HttpResContent <> "" Then
                        udtClaReqResStatus.strApiResultData = HttpResContent
                    End If
                Else
                    ' The enum status converts to its numeric text, for example "404", and the
                    ' reason phrase is kept in a private field.
                    udtClaReqResStatus.strStatusCode = HttpRes.StatusCode
                    udtClaReqResStatus.strReasonPhrase = HttpRes.ReasonPhrase
                End If
            Catch ex As Exception
                ' Timeouts, connection failures and certificate errors inside the Try land here.
                ' They leave the status code empty and set the flag and message.
                With udtClaReqResStatus
                    .bolExpErrFlag = True
                    .strExpErrMsg = ex.Message
                End With
            End Try
        End Using
        ' The return value carries nothing. All results are read through the properties.
        Return ""
    End Function
    '------------------------------------------------------------------------------------------------------
    ' creat                  :2020/11/17
    ' Purpose                : Orca側から取得した操作コマンドのデータを返す
    ' review                 :2021/11/19
    ' argument               : String        strApiUrl　:データ取得するORCA操作XMLファンクション名(パラメータ部が無い)
    '                        : String        strUrlParam:データ取得するときのパラメーター
    '                        : strPostData,postデータ XMLタグ(文字列型)
    ' responce               : String        strPostData取得したXMLデータ（戻り値）
    ' program medification   : 
    '   追加　　2020年12月02日
    '------------------------------------------------------------------------------------------------------
    Public Async Function RequestApi_PostMethod(strApiEntryUrl As String, strUrlParam As String, strPostData As String) As Task(Of String)
        '   追加　　2020年12月02日
        Dim strOrcaAuthUserName As String
        ' The steps match RequestApi_GetMethod except that strPostData is sent as the request body
        ' with POST.
        Dim strOrcaAuthUserPasswd As String
        Dim strSslAuthCertFileName As String
        Dim strSslAuthCertFilePasswd As String
        Dim intApiTimeoutSec As Integer
        Dim uriApiCmdUrlTarget As Uri
        Dim HttpAuthEncode As String
        Dim HttpRes As HttpResponseMessage

        strOrcaAuthUserName = ""
        strOrcaAuthUserPasswd = ""
        strSslAuthCertFileName = ""
        strSslAuthCertFilePasswd = ""
        intApiTimeoutSec = 0
        With udtOrcaLinkOption
            strOrcaAuthUserName = .udtOrcaApiConfig.strOrcaAuthUserName         ' ORCAライノ基本認証(ユーザー名)
            strOrcaAuthUserPasswd = .udtOrcaApiConfig.strOrcaAuthUserPasswd         ' ORCAライノ基本認証(パスワード）
            strSslAuthCertFileName = .udtOrcaApiConfig.strSslAuthCertFileName     ' ORCAライノSSL認証用クライアント証明書）
            strSslAuthCertFilePasswd = .udtOrcaApiConfig.strSslAuthCertFilePasswd      ' ORCAライノSSL認証用クライアント証明書）
            intApiTimeoutSec = .udtOrcaApiConfig.intApiTimeoutSec
        End With

        ' The Uri is built outside the Try, so a malformed URL throws to the awaiting caller
        ' instead of setting the exception flag.
        uriApiCmdUrlTarget = New Uri(strApiEntryUrl & strUrlParam)
        ' This sets the process-wide TLS 1.2 setting, the same as the GET method, before the
        ' status is cleared.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Clear_ReqestStatus()

        HttpRes = Nothing
        Dim HttpReqHandle As New WebRequestHandler
        '----- SSL 認証用クライアント証明書をセット
        If strSslAuthCertFileName <> "" Then
            ' The certificate is loaded only when a file name is configured. A wrong password or
            ' missing file throws here, outside the Try.
            Dim objX509Cert As New X509Certificate2(strSslAuthCertFileName, strSslAuthCertFilePasswd, X509KeyStorageFlags.MachineKeySet)
            HttpReqHandle.ClientCertificates.Add(objX509Cert)
        End If

        Using HttpClient As New HttpClient(HttpReqHandle)
            '   通信不全時に接続せず例外終了するのを回避する
            Try
                ' A configured timeout of 0 makes this setter throw, and the Catch then records it
                ' as an exception error.
                HttpClient.Timeout = TimeSpan.FromSeconds(intApiTimeoutSec)
                '----- Basic 認証情報をセット
                HttpAuthEncode = Convert.ToBase64String(Encoding.UTF8.GetBytes(String.Format("{0}:{1}", strOrcaAuthUserName, strOrcaAuthUserPasswd)))
                With HttpClient.DefaultRequestHeaders
                    .Authorization = New AuthenticationHeaderValue("Basic", HttpAuthEncode)
                    .Host = uriApiCmdUrlTarget.Host
                End With

                ' The body is sent as UTF-8 with content type application/xml, whatever encoding
                ' declaration the XML text itself contains.
                Dim HttpReqServiceStr As New StringContent(strPostData, Encoding.UTF8, "application/xml")

                ' After this await the method may resume on a pool thread because of
                ' ConfigureAwait(False).
                HttpRes = Await HttpClient.PostAsync(uriApiCmdUrlTarget, HttpReqServiceStr).ConfigureAwait(False)
                If HttpRes.IsSuccessStatusCode = True Then
                    Dim HttpResContent As String = Await HttpRes.Content.ReadAsStringAsync
                    ' Any 2xx response is normalised to "200". The body is stored only when it is
                    ' non-empty.
                    udtClaReqResStatus.strStatusCode = "200"
                    If HttpResContent <> "" Then
                        udtClaReqResStatus.strApiResultData = HttpResContent
                    End If
                Else
                    ' The numeric status, for example "500", and the reason phrase are kept for a
                    ' non-success reply. The result data stays empty.
                    udtClaReqResStatus.strStatusCode = HttpRes.StatusCode
                    udtClaReqResStatus.strReasonPhrase = HttpRes.ReasonPhrase
                End If
            Catch ex As Exception
                ' Exceptions raised while sending or reading are recorded in the status instead of
                ' being passed to the caller.
                With udtClaReqResStatus
                    .bolExpErrFlag = True
                    .strExpErrMsg = ex.Message
                End With
            End Try

        End Using

        ' The result is always read through the properties after awaiting.
        Return ""

    End Function

End Class
