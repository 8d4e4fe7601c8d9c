''' <summary>
''' Enums shared by the link log, its status window and the options dialog.
''' </summary>
Module Obnebex_Idx

    '-- 連携ログ ApI処理状態
    Public Enum eApiMethodStatus As Integer
        WebApiStandBy = 0       '-- 処理待ち
        WebApiInProc = 1        '-- 応答中
        WebApiFinish = 2        '-- 処理済み
        WebApiError = 9         '-- エラー
    End Enum

    '-- 連携ログ メソッド種別
    Public Enum enMethodType As Integer
        enSendHealthCount = 4   '-- ヘルスカウント送信
    End Enum

    '-- オプションID (Cls_GetRegistOption.Get_OptionItemIdToRegValName の登録データ名と対応)
    Public Enum tpORCA_REG_OPTION_ITEM_ID As Integer
        OPT_BELLATRA_HOST_URL = 11              '-- opBellatraSvrHostUrl
        OPT_BELLATRA_LINK_MODE = 12             '-- opBellatraSvrLinkMode
        OPT_ORCA_LINKSTARTDATE = 60             '-- opOrcaLinkStartDate
        OPT_ORCA_OPERA_TYPE = 61                '-- opOrcaOperationType
        OPT_ORCA_SERV_ADDRESS = 62              '-- opOrcaSvrAddress
        OPT_ORCA_PORT_NO = 63                   '-- opOrcaPortNo
        OPT_AUTH_USER_NAME = 64                 '-- opOrcaAuthUserName
        OPT_AUTH_USER_SCRT = 65                 '-- opOrcaAuthUserPasswd
        OPT_SSL_AUTH_FLG = 71                   '-- opOrcaCloudSslAuthMode
        OPT_SSL_CERT_FILE = 72                  '-- opOrcaCloudSslCertFileName
        OPT_SSL_CERT_FILE_SCRT = 73             '-- opOrcaCloudSslCertFilePasswd
        OPT_ORCA_PAT_NO_KETA = 76               '-- opOrcaPaNoKeta
        OPT_AUT_LINK_MODE = 81                  '-- opOrcaOptionLinkGetPatient
        OPT_ORCA_API_LINK_STEP = 90             '-- opOrcaOptionWatchingDataApiSec
        OPT_ORCA_API_TIMEOUT_SEC = 91           '-- opOrcaOptionApiTimeoutSec
        OPT_WATCHING_BELLATRA_EVENT_STEP = 92   '-- opOrcaOptionApiEventWatchingSec
        OPT_EVENT_API_CALL_EXNOT_CMD = 93       '-- opOrcaOptionApiEventNotCmdContinue
    End Enum

End Module
