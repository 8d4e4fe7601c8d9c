' Holds an in-memory table of up to 100,000 link-log records for API calls and exposes each
' record's fields through indexed properties. It also has lookups that turn codes into labels or
' status values. Clear_LinkLogs must run first because it allocates the table; before that, every
' property access fails on the unallocated array. Records fill from index 0 upward, and a method
' type of 0 marks the first free slot. A caller takes the next index from Get_NewLogIdx, sets a
' nonzero dtLog_LogMethodType there and fills the other fields at the same index. The functions
' then map WEB API return codes to status values, and status or method-type codes to display
' names.
Imports Obnebex.Obnebex_Idx

Public Class Cls_LinkLogs

    ''' <summary>
    ''' Fixed table size; both counting scans stop at this bound, and the valid indexes are 0 to
    ''' 99999.
    ''' </summary>
    Const clngMaxLinkLogCount As Long = 100000 '最大連携ログ件数

    ''' <summary>
    ''' Because this is an array of structures, each property setter changes the field of the stored
    ''' element in place rather than a copy.
    ''' </summary>
    Private udtLnlLinkLogData() As tpLINK_LOGS_DATA

    ''' <summary>
    '''   連携ログデータのクリア
    ''' </summary>
    Public Sub Clear_LinkLogs()
        On Error GoTo errHandler

        ' ReDim without Preserve drops every existing record; each new slot has method type 0 and
        ' Nothing strings, so the count restarts at 0.
        ReDim udtLnlLinkLogData(clngMaxLinkLogCount - 1) '連携ログデータ格納領域
        Exit Sub
errHandler:
    End Sub

    ''' <summary>
    '''   連携ログの新インデックス値の取得
    ''' </summary>
    ''' <returns></returns>
    Public Function Get_NewLogIdx() As Long
        ' Counts consecutive used slots from index 0, stopping at the first slot whose method type
        ' is 0; that count is the next free index. For example, with slots 0 to 2 filled, slot 3
        ' has type 0 and 3 is returned. A slot reset to 0 hides the records after it. With all
        ' 100000 slots used the result is 100000, one past the last index, and before
        ' Clear_LinkLogs the handler returns 0.
        On Error GoTo errHandler
        '■連携ログ数の算出
        Dim lngLogIdx As Long = 0, lngLogCount As Long = 0
        For lngLogIdx = 0 To clngMaxLinkLogCount - 1
            If udtLnlLinkLogData(lngLogIdx).intLogMethodType = 0 Then Exit For
            lngLogCount += 1
        Next
        Return lngLogCount
        Exit Function
errHandler:
    End Function

    ''' <summary>
    '''   有効なログ数を取得する
    ''' </summary>
    ''' <returns></returns>
    Public Function Get_LinkLogDataCount() As Long
        ' Same scan as Get_NewLogIdx, so the number of valid records always equals the next free
        ' index.
        On Error GoTo errHandler
        '■連携ログ数の算出
        Dim lngLogIdx As Long = 0, lngLogCount As Long = 0
        For lngLogIdx = 0 To clngMaxLinkLogCount - 1
            If udtLnlLinkLogData(lngLogIdx).intLogMethodType = 0 Then Exit For
            lngLogCount += 1
        Next
        Return lngLogCount
        Exit Function
errHandler:
    End Function

    ''' <summary>
    '''   連携ログメソッド種別名称の取得
    ''' </summary>
    ''' <param name="intMethodType"></param>
    ''' <returns></returns>
    Public Function Get_LogMethodTypeToTypeName(intMethodType As Integer) As String
        On Error GoTo errHandler
        Dim strRetTypeName As String = ""
        ' Only codes 1, 2, 3 and 6 have names; any other code, including the unused marker 0,
        ' gives "".
        Select Case intMethodType
            Case 1 : strRetTypeName = "トークン取得"
            Case 2 : strRetTypeName = "イベント監視開始"
            Case 3 : strRetTypeName = "フォルダ監視開始"
            Case 6 : strRetTypeName = "APIイベント"
        End Select
        Return strRetTypeName
        Exit Function
errHandler:
    End Function

    ''' <summary>
    '''   連携ログメソッド種別
    ''' </summary>
    ''' <returns></returns>
    Default Public Property dtLog_LogMethodType(ByVal lngLogIdx As Long) As Integer
        Get
            ' As the Default property, logs(i) reads and writes this field. The property has no
            ' error handling, so an index outside 0 to 99999, or a table not yet allocated, throws
            ' to the caller.
            Return udtLnlLinkLogData(lngLogIdx).intLogMethodType
        End Get
        Set(value As Integer)
            ' A nonzero value marks this slot as used for the counting scans; writing 0 ends the
            ' counted range at this slot.
            udtLnlLinkLogData(lngLogIdx).intLogMethodType = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログ　ApI処理状態 
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiMethodStatus(ByVal lngLogIdx As Long) As Integer
        Get
            ' Holds one of the eApiMethodStatus values, which Get_ApiMethodStatusCodeToName turns
            ' into a label.
            Return udtLnlLinkLogData(lngLogIdx).intApiMethodStatus
        End Get
        Set(value As Integer)
            udtLnlLinkLogData(lngLogIdx).intApiMethodStatus = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI　メソッド名
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiMethod(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiMethod
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiMethod = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI リクエストタイプ
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiReqType(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiReqType
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiReqType = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI コマンドURL文字列
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiCmdUrl(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiCmdUrl
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiCmdUrl = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI　コマンドオプション文字列 
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiCmdOpt(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiCmdOpt
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiCmdOpt = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI PostDataデータ文字列
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiPostData(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiPostData
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiPostData = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI Postデータ実体を保存したファイル名 
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiXmlUpFile(ByVal lngLogIdx As Long) As String
        Get
            ' Only the file name is kept; this class neither reads nor writes the file.
            Return udtLnlLinkLogData(lngLogIdx).strApiXmlUpFile
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiXmlUpFile = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログTAPI リターンデータファイルの文字列エンコード形式
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiGetXmlFileEncode(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiGetXmlFileEncode
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiGetXmlFileEncode = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI ステータスコード
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiStatusCode(ByVal lngLogIdx As Long) As Integer
        Get
            ' Stored as an Integer, apart from the text form kept by dtLog_HttpResponseStatusCode.
            Return udtLnlLinkLogData(lngLogIdx).intApiStatusCode
        End Get
        Set(value As Integer)
            udtLnlLinkLogData(lngLogIdx).intApiStatusCode = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI　レスポンス更新日時 (時分秒のみ設定）
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiUpDateTime(ByVal lngLogIdx As Long) As DateTime
        Get
            Return udtLnlLinkLogData(lngLogIdx).datApiUpDateTime
        End Get
        Set(value As DateTime)
            udtLnlLinkLogData(lngLogIdx).datApiUpDateTime = value
        End Set
    End Property

    ''' <summary>
    ''' 連携ログPI　レスポンス結果コード 
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiResultCode(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiResultCode
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiResultCode = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログPI　レスポンス結果メッセージ
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiResultMessage(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiResultMessage
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiResultMessage = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログAPI レスポンス取得データ情報  
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ApiResultData(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strApiResultData
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strApiResultData = value
        End Set
    End Property


    ''' <summary>
    '''  連携ログ　エラーメッセージ　 
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_ErrMsgText(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strErrMsgText
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strErrMsgText = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログ 患者番号
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_PaNo(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strPaNo
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strPaNo = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログ漢字氏名
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_PaName(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strPaName
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strPaName = value
        End Set
    End Property

    ''' <summary>
    '''   連携ログ HttpResponsコード
    ''' </summary>
    ''' <returns></returns>
    Public Property dtLog_HttpResponseStatusCode(ByVal lngLogIdx As Long) As String
        Get
            Return udtLnlLinkLogData(lngLogIdx).strHttpResponseStatusCode
        End Get
        Set(value As String)
            udtLnlLinkLogData(lngLogIdx).strHttpResponseStatusCode = value
        End Set
    End Property

    ''' <summary>
    '''   1OrcaAPiリクエストコードをログ　ApI処理状態コード に変換
    ''' </summary>
    ''' <param name="intPmCmdRetCode">WEBAPI戻り値</param>
    ''' <returns></returns>
    Public Function Get_OrcaApiRetCodeToApiMethodStatus(intPmCmdRetCode As Integer) As Integer
        On Error GoTo errHandler
        ' Only 1 counts as success: 1 gives WebApiFinish, while 0 or any other value gives
        ' WebApiError.
        Dim intRtStatus As Integer = eApiMethodStatus.WebApiFinish
        If intPmCmdRetCode <> 1 Then intRtStatus = eApiMethodStatus.WebApiError
        Return intRtStatus
        Exit Function
errHandler:
    End Function

    ''' <summary>
    '''   Log　ApI処理状態コード →　名称の変換
    ''' </summary>
    ''' <param name="intStatusCode">状態</param>
    ''' <returns></returns>
    Public Function Get_ApiMethodStatusCodeToName(intStatusCode As Integer) As String
        On Error GoTo errHandler
        Dim strRetString As String = ""
        ' Values outside these four enum members give "".
        Select Case intStatusCode
            Case eApiMethodStatus.WebApiStandBy : strRetString = "処理待ち"
            Case eApiMethodStatus.WebApiInProc : strRetString = "応答中"
            Case eApiMethodStatus.WebApiFinish : strRetString = "処理済み"
            Case eApiMethodStatus.WebApiError : strRetString = "エラー"
        End Select

        Return strRetString
        Exit Function
errHandler:
    End Function

    ''' <summary>
    '''   連携ログの構造体
    ''' </summary>
    Private Structure tpLINK_LOGS_DATA
        ''' <summary>
        ''' Zero here is the free-slot marker that the counting scans stop at, so a used record must
        ''' hold a nonzero type.
        ''' </summary>
        Dim intLogMethodType As Integer '連携ログ　メソッド種別
        Dim strErrMsgText As String '     連携ログ　エラーメッセージ
        Dim intApiMethodStatus As Integer ' 連携ログ　ApI処理状態 0未定義、1実行、2API実行済み、9:エラーで処理失敗
        Dim strApiReqType As String ' 連携ログAPI リクエストタイプ
        Dim strApiMethod As String '  連携ログAPI　メソッド名
        Dim strApiCmdUrl As String '  連携ログAPI Urlコマンド文字列
        Dim strApiCmdOpt As String ' 連携ログAPI　コマンドオプション文字列 
        Dim strApiPostData As String ' 連携ログAPIのPostデータ文字列 
        Dim strApiXmlUpFile As String ' 連携ログAPI Post用XMLファイル名
        Dim strApiGetXmlFileEncode As String '連携ログTAPI　取得xmlデータ文字コード情報 
        Dim intApiStatusCode As Integer ' 連携ログAPI　レスポンスステータスコード 
        Dim datApiUpDateTime As DateTime ' 連携ログAPI　レスポンス更新日時 (時分秒のみ設定）
        Dim strApiResultCode As String ' 連携ログAPI　レスポンス結果コード 
        Dim strApiResultMessage As String ' 連携ログAPI　レスポンス結果メッセージ 
        Dim strApiResultData As String ' 連携ログPI 取得データ情報  
        Dim strHttpResponseStatusCode As String '連携ログ Httpレスポンスステータスコード情報 
        Dim strPaNo As String ' 連携ログ　患者番号
        Dim strPaName As String '連携ログ　漢字氏名 
    End Structure

End Class
