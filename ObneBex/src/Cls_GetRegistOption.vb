' Reads option settings from the registry as strings. The path through Get_OptionItemRegData is:
' option ID to value name via the Select table, then registry read, then Unprotect_OptionSecret
' for the two password IDs. Protect_OptionSecret is the matching step for storing a password. Its
' Base64 output is the form the reader can unprotect, and only for the same Windows user who
' protected it.
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Maps option IDs to value names and reads them from HKEY_CURRENT_USER\Software\Obnebex.
''' </summary>
Public Class Cls_GetRegistOption

    ''' <summary>
    '''   オプションID→登録データ名の変換
    ''' </summary>
    ''' <param name="intOpID">オプションID</param>
    ''' <returns>登録データ名 ""は定義なし</returns>
    Public Function Get_OptionItemIdToRegValName(intOpID As Integer) As String
        ' IDs not listed below return "". These strings are the stored value names, so changing
        ' one makes settings already saved under the old name unreadable by this class.
        On Error GoTo errHandler

        Dim strRegVal As String = ""
        Select Case intOpID
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_HOST_URL : strRegVal = "opBellatraSvrHostUrl" '❒AHISクラウド用リンクサーバー設定
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_LINK_MODE : strRegVal = "opBellatraSvrLinkMode" '❒AHISへの連携種別
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_LINKSTARTDATE : strRegVal = "opOrcaLinkStartDate" '☆ORCAへの連携起点の日付
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_OPERA_TYPE : strRegVal = "opOrcaOperationType" '☆ORCA運用種別
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_SERV_ADDRESS : strRegVal = "opOrcaSvrAddress" '☆ORCA運用 HOSTサーバーアドレス
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PORT_NO : strRegVal = "opOrcaPortNo" '☆ORCA運用 ポート番号
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_NAME : strRegVal = "opOrcaAuthUserName" '☆ORCA運用 クラウドログイン ユーザー名
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_SCRT : strRegVal = "opOrcaAuthUserPasswd" '☆ORCA運用 クラウドログイン　パスワード
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_AUTH_FLG : strRegVal = "opOrcaCloudSslAuthMode" '☆ORCAクラウド　クライアント証明書連携モード
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE : strRegVal = "opOrcaCloudSslCertFileName" '☆ORCAクラウド ssl連携 証明書ファイル名
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE_SCRT : strRegVal = "opOrcaCloudSslCertFilePasswd" '☆ORCAクラウド ssl連携 証明書パスワード
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PAT_NO_KETA : strRegVal = "opOrcaPaNoKeta" '☆ORCA患者番号ケタ数
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUT_LINK_MODE : strRegVal = "opOrcaOptionLinkGetPatient" '☆ORCAオプション　新規連携時には保険者コンボ値を有効にする
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_LINK_STEP : strRegVal = "opOrcaOptionWatchingDataApiSec" '☆ORCA　データイベント監視API　自動実行時間(秒）
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_TIMEOUT_SEC : strRegVal = "opOrcaOptionApiTimeoutSec" '☆ORCA　API接続タイムアウト(秒）
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_WATCHING_BELLATRA_EVENT_STEP : strRegVal = "opOrcaOptionApiEventWatchingSec" '☆ORCA　データイベント監視API　ポーリング時間(秒)
            Case tpORCA_REG_OPTION_ITEM_ID.OPT_EVENT_API_CALL_EXNOT_CMD : strRegVal = "opOrcaOptionApiEventNotCmdContinue" '☆ORCA　データイベント処理無しの場合に削除せず再検索化
        End Select

        Return strRegVal
        '---------------------------------------------
        Exit Function
errHandler:
        '----------------------------------------------------
    End Function


    ''' <summary>
    '''   設定オプション値（レジストリ）を取得する
    ''' </summary>
    ''' <param name="intOpID">オプションid</param>
    ''' <returns>レジスト値、なしの場合は"",Nothingは異常</returns>
    Public Function Get_OptionItemRegData(intOpID As Integer) As String
        On Error GoTo errHandler

        ' Setting the result to Nothing first means the error path returns Nothing, which callers
        ' can tell apart from "" (value not set).
        Get_OptionItemRegData = Nothing
        Dim strRegFolder As String = "HKEY_CURRENT_USER\Software\Obnebex"
        ' An ID with no mapping gives "" here, and an empty value name makes GetValue read the
        ' key's default value instead.
        Dim strRegVal As String = Get_OptionItemIdToRegValName(intOpID)
        Dim rtVal As String = ""
        ' The Nothing default is returned when the value is absent, and GetValue also gives
        ' Nothing when the key itself is missing; both cases end as "".
        Dim regData = My.Computer.Registry.GetValue(strRegFolder, strRegVal, Nothing)
        If IsNothing(regData) = False Then
            ' CType turns a DWORD into its decimal text; a value type that cannot convert to
            ' String raises, and the function then returns Nothing.
            rtVal = CType(regData, String)
        Else
            rtVal = ""
        End If
        ' Only the two password options are unprotected; every other option is returned exactly as
        ' stored.
        If intOpID = tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_SCRT Or intOpID = tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE_SCRT Then
            rtVal = Unprotect_OptionSecret(rtVal)
        End If
        Return rtVal
        '=======================================================================
        Exit Function
        '-----------------------------------------------------------------------
errHandler:
        '-----------------------------------------------------------------------
    End Function

    ''' <summary>
    '''   パスワードを現在のユーザーだけが戻せる形にする（レジストリ保存用）
    ''' </summary>
    ''' <param name="strSecret">パスワード</param>
    ''' <returns>保護したデータ(Base64)</returns>
    Public Function Protect_OptionSecret(strSecret As String) As String
        ' There is no error handling here, so a Nothing secret or a protection failure throws to
        ' the caller. No extra entropy is supplied, so only the CurrentUser scope binds the data.
        Dim bytData() As Byte = Encoding.UTF8.GetBytes(strSecret)
        Return Convert.ToBase64String(ProtectedData.Protect(bytData, Nothing, DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    '''   保護したパスワードを戻す。保護せずに保存された値はそのまま返す
    ''' </summary>
    ''' <param name="strRegData">レジストリの値</param>
    ''' <returns>パスワード</returns>
    Private Function Unprotect_OptionSecret(strRegData As String) As String
        Try
            ' Any failure, such as text that is not Base64 or was protected under another user,
            ' returns the input unchanged, so a password stored without protection still reads
            ' back as is.
            Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(strRegData), Nothing, DataProtectionScope.CurrentUser))
        Catch ex As Exception
            Return strRegData
        End Try
    End Function

End Class
