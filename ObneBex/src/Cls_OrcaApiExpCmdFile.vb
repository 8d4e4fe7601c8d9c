' Loads a Shift_JIS command file of up to 100 lines into a row array. It can then split each row
' into a name and value pair by commas, or walk the rows to build ORCA API request addresses.
' ImportFile_OrcaApiExpCmd must run first, because RequestOrca_ApiCmd, ReadFile_ApiCmdData and the
' default row property all read the array it fills. Get_FileRowData and Clear_FileColValue share
' the field array that ReadFile_ApiCmdData reads after each split.
Option Strict Off
Option Explicit On

Public Class Cls_OrcaApiExpCmdFile

    ''' <summary>
    ''' Highest index, not a count: the row, field and parameter arrays are sized 0 to 99, so each
    ''' holds 100 entries.
    ''' </summary>
    Private Const cnOREXPCMDFILE_EXPORT_CMD_FILE_MAX_ROWS As Integer = 99

    Private Enum enORAPIEXPCMD_CMD_FILE_COLUMN
        fcPARAM_NAME = 0
        fcPARAM_DATA = 1
    End Enum

    Private Structure tpORAPIEXPCMD_API_CMD_DATA
        Dim strParamName As String '設定項目名
        Dim strParamData As String '設定内容
    End Structure

    ''' <summary>
    ''' Last load error text. A read exception stores its message here, but ImportFile then replaces
    ''' it with its own message for the -1 result.
    ''' </summary>
    Private strOnErrMsgText As String = ""
    Private rstrCmdFileRowData() As String 'コマンドファイルの行データ
    Private rstrFileColValue() As String 'ファイルの項目(セル値)
    Private clsFuncFile As New Cls_FuncFile
    Private clsFuncChar As New Cls_FuncChar
    Private clsUdpRcvCmd As New Cls_UdpRcvCmd
    ''' <summary>
    ''' Name and value pairs filled by ReadFile_ApiCmdData, one per row whose first field is not
    ''' empty, packed from index 0.
    ''' </summary>
    Private udtOrapiexpcmdApiCmdParam() As tpORAPIEXPCMD_API_CMD_DATA
    '-----------------------------------------------------------------------
    '機能:外部ジョブデータ ORCA API森へ渡すコマンド,IFENC.COM(OSごと)のロード
    '引数:strJobCmdFile=ロードするコマンドファイル
    '戻値:Integer ファイル（レコード数）
    '備考:
    '-----------------------------------------------------------------------
    Public Function ImportFile_OrcaApiExpCmd(strJobCmdFile As String) As Integer
        On Error GoTo ErrorHandler
        ImportFile_OrcaApiExpCmd = 0

        Dim intRtn As Integer = 0
        'データファイル(TSV)のオープン
        If Dir(strJobCmdFile) = "" Then
            ' Dir gives an empty string when no file matches, so the function stops with 0 before
            ' opening anything.
            strOnErrMsgText = "(ORCAコマンド)ファイルが見つかりませんでした。"
            Exit Function
        End If

        'ORCAコマンドファイルオープン
        intRtn = OpenFile_ApiCmdData(strJobCmdFile)

        '戻り値による処理
        Select Case intRtn
            Case -1 'ファイルが見つかりません
                strOnErrMsgText = "ORCAコマンドファイルの読込に失敗しました。"
                Exit Function

            Case 0 'データなし
                strOnErrMsgText = "ファイルにコマンドデータが見つかりませんでした。"
                Exit Function

            Case Else
                '戻り値を返す
                ImportFile_OrcaApiExpCmd = intRtn
        End Select
        Exit Function
ErrorHandler:
        ' Any runtime error leaves the result at the 0 set at the start, after the error is
        ' reported.
        Call ShowMsg_OnError(Err.Number, Err.Description, "ImportFile_OrcaApiExpCmd")
        Exit Function
    End Function

    '-----------------------------------------------------------------------
    '機能:コマンドファイルデータを読込む
    '引数:strJobFileName=コマンドファイル名
    '戻値:Integer -1=ファイルなし
    '      n=読込み件数
    '備考:
    '-----------------------------------------------------------------------
    Private Function OpenFile_ApiCmdData(strJobFileName As String) As Integer
        Dim intCnt As Integer = 0
        Dim strTmpData As String = ""

        ' ReDim discards earlier rows and sets every slot to Nothing, which later marks where the
        ' file data ends.
        ReDim rstrCmdFileRowData(99)
        Try
            Using rStreamReader As New System.IO.StreamReader(strJobFileName, System.Text.Encoding.GetEncoding("Shift_JIS"))
                strTmpData = rStreamReader.ReadLine()

                While strTmpData IsNot Nothing
                    ' Stops once 100 lines are stored; a 101st line is read but dropped, so the
                    ' return never exceeds 100.
                    If intCnt > cnOREXPCMDFILE_EXPORT_CMD_FILE_MAX_ROWS Then
                        Exit While
                    End If

                    rstrCmdFileRowData(intCnt) = strTmpData
                    intCnt += 1
                    strTmpData = rStreamReader.ReadLine()
                End While
            End Using

        Catch ex As Exception
            strOnErrMsgText = ex.Message
            ' -1 stands for any open or read failure, including a file removed after the Dir
            ' check.
            intCnt = -1
        End Try
        Return intCnt
    End Function

    '-----------------------------------------------------------------------
    '機能:ファイルから外部内部連携情報をリードする
    '引数:strJobFileName=コマンドファイル名
    '戻値:
    '備考:
    '-----------------------------------------------------------------------
    Private Function ReadFile_ApiCmdData(strJobFileName As String) As Integer
        On Error GoTo ErrorHandler

        Dim intCnt As Integer = 0
        Dim intRecordCnt As Integer = 0
        Dim strFileRowData As String = ""

        '出力レコード数
        Dim intRecordMax As Integer = 0
        '−−−−−−−−−−−−−−−−−−−
        Dim strParamName As String = ""
        Dim strParamData As String = ""
        ' Each call rebuilds the parameter array, so pairs from an earlier call are lost.
        ReDim udtOrapiexpcmdApiCmdParam(99)

        intCnt = 0
        Do
            strFileRowData = rstrCmdFileRowData(intCnt)
            ' Nothing compares equal to "" in this test, so unread slots are skipped like blank
            ' lines.
            If strFileRowData <> "" Then
                ' A zero count means the split failed and the row is ignored. A one-field row
                ' still gives a pair, with field 1 already cleared to "".
                If Get_FileRowData(strFileRowData) <> 0 Then
                    'ファイル項目の設定
                    If rstrFileColValue(0) <> "" Then
                        strParamName = rstrFileColValue(0)
                        strParamData = rstrFileColValue(1)
                        With udtOrapiexpcmdApiCmdParam(intRecordCnt)
                            .strParamName = strParamName
                            .strParamData = strParamData
                        End With
                        intRecordCnt += 1
                    End If
                End If
            End If
            ' Rows 0 to 98 are scanned; the loop ends when the index passes 98.
            intCnt += 1
        Loop Until intCnt > (cnOREXPCMDFILE_EXPORT_CMD_FILE_MAX_ROWS - 1)

        intRecordMax = intRecordCnt

        Return intRecordMax
' Any error falls through to the end with the default 0, for example when no file has been loaded
' and the row array is Nothing.
ErrorHandler:
    End Function

    '-----------------------------------------------------------------------
    '機能:フィールド値格納変数を初期化する
    '引数:
    '戻値:
    '備考:
    '-----------------------------------------------------------------------
    Private Sub Clear_FileColValue()
        On Error GoTo ErrorHandler
        Dim intCnt As Integer = 0

        ' Every field is reset to "" before a split, so fields a short row lacks read as empty
        ' rather than keeping values from the previous row.
        ReDim rstrFileColValue(99)

        For intCnt = 0 To cnOREXPCMDFILE_EXPORT_CMD_FILE_MAX_ROWS
            rstrFileColValue(intCnt) = ""
        Next
        Exit Sub
ErrorHandler:
    End Sub

    '-----------------------------------------------------------------------
    '機能:エクスポートコマンドファイルからのデータからフィールド値を取得
    '引数:strRow=対象データ(1行)
    '戻値:
    '備考:
    '-----------------------------------------------------------------------
    Private Function Get_FileRowData(strRow As String) As Integer
        On Error GoTo ErrorHandler

        Dim intCnt As Integer = 0
        Dim intCommaPos As Integer = 0 'カンマの位置
        Dim intStartPos As Integer = 0 'データ開始位置
        Dim strWkBuf As String = ""
        Dim lngLen As Integer = 0
        Dim blnChgLoopEnd As Boolean = False


        'フィールド値格納変数の初期化
        Call Clear_FileColValue()
        intStartPos = 1

        ' Each pass takes one field. Trace a,"b" ,c: pass 0 stores a, pass 1 strips quotes and
        ' trims to b, pass 2 finds no comma, stores c and exits, returning 3.
        For intCnt = 0 To 200
            intCommaPos = InStr(intStartPos, strRow, ",")

            If intCommaPos > 0 Then
                strWkBuf = Mid(strRow, intStartPos, (intCommaPos - intStartPos))

                blnChgLoopEnd = False
                ' The loop ends only when no quote is left in the field, so every double quote is
                ' removed, not only enclosing ones.
                Do While blnChgLoopEnd = False

                    '変換対象文字の検出
                    If InStr(1, strWkBuf, """", vbTextCompare) > 0 Then
                        strWkBuf = clsFuncChar.Change_CharToChar(strWkBuf, """", "")
                    Else
                        blnChgLoopEnd = True
                    End If
                Loop

                'フィールド値の格納
                rstrFileColValue(intCnt) = RTrim(LTrim(strWkBuf))

                '次の検索文字列の先頭位置を決定
                intStartPos = intCommaPos + 1

            Else
                lngLen = Len(strRow) - intStartPos + 1
                ' A row ending in a comma, such as "a,", leaves nothing after it: field 1 is
                ' stored as "" and the count is 2.
                If lngLen < 1 Then
                    rstrFileColValue(intCnt) = ""
                    Exit For
                End If
                'フィールド値の格納
                strWkBuf = Mid(strRow, intStartPos, lngLen)

                '変換対象文字の検出
                If InStr(1, strWkBuf, """", vbTextCompare) > 0 Then
                    strWkBuf = clsFuncChar.Change_CharToChar(strWkBuf, """", "")
                End If

                'フィールド値の格納
                rstrFileColValue(intCnt) = RTrim(LTrim(strWkBuf))
                Exit For

            End If
        Next

        ' intCnt is the index of the last field, so adding 1 gives the field count. A row with
        ' more than 100 fields has no slot for field 100; the error skips this line and the
        ' function returns 0.
        Get_FileRowData = intCnt + 1
        Exit Function
ErrorHandler:
    End Function

    '-----------------------------------------------------------------------
    '機能:コマンドファイルの行(1行)データ(***,***,***)取得
    '引数:Integer [in] 行INDEX
    '戻値:String 該当行データ(***,***,***) を返す
    '     NOTHING = 該当データなし
    '備考:
    '-----------------------------------------------------------------------
    Default Public Property dtExpCmdFileRowData(ByVal intRowIdx As Integer) As String
        Get
            ' Unread slots return Nothing; an index outside 0 to 99 or a call before any load
            ' raises an error. Assignments are ignored.
            Return rstrCmdFileRowData(intRowIdx)
        End Get
        Set(value As String)
        End Set
    End Property
    '-----------------------------------------------------------------------
    '機能:ORCA API森にコマンドを発行する
    '引数:
    '戻値:
    '備考:
    '-----------------------------------------------------------------------
    Public Function RequestOrca_ApiCmd() As Boolean
        On Error GoTo ErrorHandler

        Dim intCnt As Integer = 0
        Dim strRowData As String = ""

        Dim strSvrHostUrl As String = ""
        Dim strOrcaHost As String = ""
        Dim strOrcaPortNo As String = ""
        Dim strApiCmdUrl As String = ""
        Dim strApiCmdOpt As String = ""
        Dim strOpCmdTimmingSec As String = ""

        Dim intOpCmdTimmingSec As Integer = 0
        Dim strBaseUrl As String = "http://"

        ' Rows are taken in file order. Only svrhosturl, orcahost, orcaportno, apicmdurl,
        ' apicmdopt and opcmdtimmingsec are kept; the other keys are read and discarded.
        For intCnt = 0 To cnOREXPCMDFILE_EXPORT_CMD_FILE_MAX_ROWS

            strRowData = rstrCmdFileRowData(intCnt)

            ' An unread slot is Nothing, so the loop stops at the end of the file data. A blank
            ' line is "" and only builds no address.
            If strRowData Is Nothing Then
                Exit For
            End If
            With clsUdpRcvCmd
                strSvrHostUrl = .Get_SetParamStr("svrhosturl", strRowData)
                .Get_SetParamStr("taskueqid", strRowData)
                strOrcaHost = .Get_SetParamStr("orcahost", strRowData)
                strOrcaPortNo = .Get_SetParamStr("orcaportno", strRowData)
                .Get_SetParamStr("orcausername", strRowData)
                .Get_SetParamStr("orcapassword", strRowData)
                .Get_SetParamStr("apireqtype", strRowData)
                .Get_SetParamStr("apimethod", strRowData)
                strApiCmdUrl = .Get_SetParamStr("apicmdurl", strRowData)
                strApiCmdOpt = .Get_SetParamStr("apicmdopt", strRowData)
                .Get_SetParamStr("xmlpostdata", strRowData)
                .Get_SetParamStr("apixmlupfile", strRowData)
                .Get_SetParamStr("apicertfile", strRowData)
                .Get_SetParamStr("apicertfilekey", strRowData)
                .Get_SetParamStr("getxmlfileencode", strRowData)
                strOpCmdTimmingSec = .Get_SetParamStr("opcmdtimmingsec", strRowData)

                '実行間隔(秒)
                intOpCmdTimmingSec = 0
                ' A non-numeric or empty interval means no pause. CInt rounds .5 to the nearest
                ' even integer, so "2.5" gives 2.
                If IsNumeric(strOpCmdTimmingSec) Then
                    intOpCmdTimmingSec = CInt(strOpCmdTimmingSec)
                End If
            End With

            ' A row without svrhosturl builds no address and causes no pause.
            If strSvrHostUrl <> "" Then
                '2列目以降の場合、指定された秒数(実行間隔)の間隔を開ける
                If intCnt > 0 And intOpCmdTimmingSec > 0 Then
                    Call Pause_Run(intOpCmdTimmingSec)
                End If

                strBaseUrl = "http://"
                If InStr(1, strOrcaHost, "https://", vbTextCompare) > 0 Then
                    strBaseUrl = ""
                End If

                Dim strUri As String = strBaseUrl & strOrcaHost & ":" & strOrcaPortNo & strApiCmdUrl & strApiCmdOpt
                Debug.Print("[test]" & strUri)

            End If

        Next

        Return True
' Any runtime error jumps past the return above and yields the default False.
ErrorHandler:
    End Function

End Class
