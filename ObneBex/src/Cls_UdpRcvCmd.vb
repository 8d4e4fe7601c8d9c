''' <summary>
''' Recognises command markers in received text and pulls parameter values out of it.
''' cmdLinkUdpClient_Receive looks for a known marker with Check_LinkRcvCmdCode, which tries each
''' type code against Get_RcvCmdTypeToCmdStr. It returns the matching code, and Get_SetParamStr
''' reads values written as "[#name#]=value". Only type 10, the "{orcaapi}" marker, has a string and
''' a display name, so every other code finds nothing. intUrcRunRcvCmdStatus holds the code while a
''' command is being handled, and a new call is rejected with a message box while it is nonzero.
''' </summary>
Public Class Cls_UdpRcvCmd
    '------------------------------------------------------
    'class 内 クラスCLS新規インスタンス（構造体を含む）
    '------------------------------------------------------
    Private intUrcRunRcvCmdStatus As Integer = 0
    Private strUrcCmdOpenImgFileNames As String = ""
    Private strUrcErrMsgText As String = ""
    '------------------------------------------------------
    'class 内 クラスCLS新規インスタンス（構造体を含む）
    '------------------------------------------------------
    Private clsFuncFile As New Cls_FuncFile
    Private clsFuncChar As New Cls_FuncChar
    Private clsBellatraUrlScheme As New Cls_BellatraUrlSchema
    Private clsGetAppPath As New Cls_GetAppInstPath
    '------------------------------------------------------------------------------------------------------
    ' creat                   :2020/11/1
    ' Purpose                 : JANUSES連携プロトコル応答→AHIS連携画面呼出し
    ' argument                : 
    ' responce                :
    ' program medification    :
    '------------------------------------------------------------------------------------------------------
    Public Function cmdLinkUdpClient_Receive(strRcvStr As String) As Integer
        On Error GoTo Err_back
        '
        Dim intRtClickCmdCode As Integer
        Dim intRcvCmdCode As Integer
        Dim strRcvCmdStr As String
        Dim strRcvCmdName As String

        intRtClickCmdCode = 0
        strRcvCmdName = ""
        strRcvCmdStr = ""
        '
        '　前回の連携トグルコマンド実行中？
        '　前回の連携トグルコマンド実行中にトグルコマンドを実行すると想定外の状態となる為
        '
        '　実行中はエラー終了とする
        If intUrcRunRcvCmdStatus > 0 Then
            ' The display name of the command still running appears in the warning, and 0 is
            ' returned, as for unrecognised text.
            strRcvCmdName = Me.Get_RcvCmdTypeToCmdName(intUrcRunRcvCmdStatus)
            MsgBox("直前の[" & strRcvCmdName & "]コマンドが現在実行中です。" & vbCrLf & _
                       "しばらくしてから再度実行してください。", vbExclamation, "(AHIS連携アプリ)エラーメッセージ")
            '
            Return 0    '       無償で終了する（エラー）
        End If
        '
        ' 受信電文内容から受信コマンドをコード変換する Function を実行する
        intRcvCmdCode = Me.Check_LinkRcvCmdCode(strRcvStr)
        ' A return of 0 means no known marker was found. Callers cannot tell this apart from the
        ' busy case or an error.
        If intRcvCmdCode = 0 Then
            '   コマンド文字(JANUSES連携トグルプロトコル文字)が見つからないので処理を終える、正常終了となる
            Return 0
        End If

        ' The busy marker is set to the command code and is cleared again before this method
        ' returns.
        intUrcRunRcvCmdStatus = intRcvCmdCode
        ' 受信コマンドに該当する送信コマンド文字列を取得する
        strRcvCmdStr = Me.Get_RcvCmdTypeToCmdStr(intRcvCmdCode)
        ' 共通アプリから連携コマンド文字を無償文字に置き換える
        clsFuncChar.Change_CharToChar(strRcvStr, strRcvCmdStr, "")
        '
        intUrcRunRcvCmdStatus = 0
        '   該当する連携コマンドコードを返し終了する 
        Return intRcvCmdCode
' On any error, intRtClickCmdCode is returned, which is still 0 here.
Err_back:
        ' 例外処理が発生した場合戻り値に特定の値をセットする →　クライアントソケットを閉じる
        '
        Return intRtClickCmdCode
    End Function
    '------------------------------------------------------------------------------------------------------
    ' creat                   :2020/01/25
    ' Purpose                 :  クリック連携コマンドコードをチェック回路
    ' argument                : strRcvStr     受信文字列
    ' responce                : 0             該当コマンドなし
    '                         : Else          連携コマンドコード
    ' program medification    :
    '------------------------------------------------------------------------------------------------------
    Private Function Check_LinkRcvCmdCode(strRcvStr As String) As Integer
        On Error GoTo Err_back
        '
        Dim intRtCmdCode As Integer
        Dim intMin_RcvCmdType As Integer
        Dim intMax_RcvCmdType As Integer
        Dim intSetRcvCmdType As Integer
        Dim strSetRcvCmdStr As String

        intSetRcvCmdType = 0
        intRtCmdCode = 0

        ' Codes 1 to 22 are tried in ascending order, and the first one whose marker appears wins.
        intMin_RcvCmdType = 1
        intMax_RcvCmdType = 22

        For intSetRcvCmdType = intMin_RcvCmdType To intMax_RcvCmdType
            strSetRcvCmdStr = Get_RcvCmdTypeToCmdStr(intSetRcvCmdType)

            ' Undefined types come back as "", so only defined markers are searched for.
            If strSetRcvCmdStr <> "" Then
                ' The search is case-insensitive, so "…{ORCAAPI}…" matches type 10's "{orcaapi}"
                ' and returns 10.
                If InStr(strRcvStr, strSetRcvCmdStr, vbTextCompare) > 0 Then
                    intRtCmdCode = intSetRcvCmdType
                    Exit For
                End If
            End If
        Next
        '
        Return intRtCmdCode
err_back:
        Return intRtCmdCode

    End Function
    '------------------------------------------------------------------------------------------------------
    ' creat                   :2020/01/25
    ' Purpose                 :  コマンド種別から連携コマンド文字列を返す
    ' argument                : intCmdType    コマンド種別
    ' responce                : String        連携コマンド文字列
    ' program medification    :
    '------------------------------------------------------------------------------------------------------
    Private Function Get_RcvCmdTypeToCmdStr(intCmdType As Integer) As String
        On Error GoTo Err_back
        '
        Dim strRtRcvCmdStr As String

        strRtRcvCmdStr = ""

        ' Only type 10 has a marker. The word is wrapped in braces, giving "{orcaapi}", and every
        ' other type gives "".
        Select Case intCmdType
            Case 10     'BELLATRA ORCA Linkのコマンド
                strRtRcvCmdStr = "orcaapi"
        End Select
        '
        If strRtRcvCmdStr <> "" Then strRtRcvCmdStr = "{" & strRtRcvCmdStr & "}"
        '
        Return strRtRcvCmdStr
Err_back:
        Return ""
    End Function
    '------------------------------------------------------------------------------------------------------
    ' creat  :2020/01/25
    ' Purpose:  コマンド種別からコマンド名を返す
    ' argument                : intCmdType    コマンド種別
    ' responce                : String        コマンド名
    ' program medification    :
    '------------------------------------------------------------------------------------------------------
    Private Function Get_RcvCmdTypeToCmdName(intCmdType As Integer) As String
        On Error GoTo Err_back
        '
        Dim strRtRcvCmdName As String
        strRtRcvCmdName = ""

        ' Only type 10 has a display name. Other types give "", which then appears as empty
        ' brackets in the busy message.
        Select Case intCmdType
            Case 10     'BELLATRA ORCA Linkのコマンド
                strRtRcvCmdName = "ORCA連携API"
        End Select
        '
        Return strRtRcvCmdName
Err_back:
        Return ""
    End Function
    '------------------------------------------------------------------------------------------------------
    ' creat                   :2020/01/25
    ' Purpose                 :  受信データから指定パラメータの値を取り出す
    ' argument                : Str strPramName  パラメータ名
    '                         : Str strRcvData   受信データ 「[#strPramName#]=データ」
    ' program medification    :
    '------------------------------------------------------------------------------------------------------
    Public Function Get_SetParamStr(strPramName As String, strRcvData As String) As String
        On Error GoTo Err_back
        '
        Dim strHitString As String
        Dim strSetKeyName As String
        Dim lpKeyCommaPosition As Integer
        Dim lpKeyIsPoint As Integer
        Dim lpToNextKeyPoint As Integer
        Dim lpDataLen As Integer

        strHitString = ""
        strSetKeyName = ""
        lpKeyCommaPosition = 0
        lpKeyIsPoint = 0
        lpToNextKeyPoint = 0
        ' The key includes its brackets and the equals sign. For example, name "id" gives
        ' "[#id#]=", and the search is case-insensitive.
        strSetKeyName = "[#" & strPramName & "#]="

        lpKeyCommaPosition = InStr(strRcvData, strSetKeyName, vbTextCompare)
        If lpKeyCommaPosition = 0 Then
            Return ""
        End If
        ' The value starts just after the first "=" at or after the key's start.
        lpKeyIsPoint = InStr(lpKeyCommaPosition, strRcvData, "=", vbTextCompare)
        If lpKeyIsPoint = 0 Then
            Return ""
        End If

        ' The value ends at the next "[#", or at the end of the text when there is none. For
        ' "[#id#]=42[#n#]=x", "=" is at 7 and "[#" at 10, so the length is 10 − 8 = 2 and the
        ' result is "42".
        lpToNextKeyPoint = InStr(lpKeyIsPoint, strRcvData, "[#", vbTextCompare)
        If lpToNextKeyPoint = 0 Then
            lpToNextKeyPoint = Len(strRcvData) + 1
        End If
        If lpToNextKeyPoint = lpKeyIsPoint Then
            Return ""
        End If
        ' An empty value, as in "[#id#]=[#n#]", gives a length of 0 and so returns "".
        lpDataLen = lpToNextKeyPoint - (lpKeyIsPoint + 1)
        strHitString = Mid(strRcvData, lpKeyIsPoint + 1, lpDataLen)
        '
        Return strHitString
        '
Err_back:
        Return ""
    End Function

End Class
