''' <summary>
''' Checks for an update patch at a download folder URL and applies it. Check_NewUpdatePatch
''' downloads a definition text file into bellatraOrcaLinkPath. ReadFile_PatchTxt reads that file
''' through OpenFile_TextFile and Get_FileRowData, which share the row and column arrays held as
''' fields, and the version read is compared with a fixed version. UpdateStart_NewPatch then
''' downloads the patch zip, extracts it into a PatchArchives folder, launches the patch executable
''' and exits the application. Failures end in False after a message box or a ShowMsg_OnError call.
''' </summary>
Public Class Cls_UpdatePatch

    Const cnBELLATRA_ORCA_LINK_SUPPORT_DOWNLOADS_FOLDER_URL As String = "https://updates.example/download/orcalink2/"
    Const cnBELLATRA_ORCA_UPDATE_PATCH_INF_TXT_FILE_NAME As String = "ahorcalinkuppatch.txt"
    Const cnBELLATRA_ORCA_UPDATE_PATCH_ZIP_FILE_NAME As String = "ahorcalinkuppatch.zip"
    Const cnBELLATRA_ORCA_PATCH_UPDATE_EXE As String = "RalroVel.exe"

    ''' <summary>
    ''' Taken from the app setting of the same name, or from the constant when that setting is
    ''' absent; file names are appended directly, so the value needs the trailing slash the default
    ''' has.
    ''' </summary>
    Private strDownloadsFolderUrl As String = If(System.Configuration.ConfigurationManager.AppSettings("BELLATRA_ORCA_LINK_SUPPORT_DOWNLOADS_FOLDER_URL"), cnBELLATRA_ORCA_LINK_SUPPORT_DOWNLOADS_FOLDER_URL)
    ''' <summary>
    ''' Set only in OpenFile_TextFile's Catch; Check_NewUpdatePatch shows it instead of the generic
    ''' read-failure text when it is not empty.
    ''' </summary>
    Private strOnErrMsgText As String = ""
    ''' <summary>
    ''' Lines of the definition file, filled by OpenFile_TextFile into slots 0 to 99.
    ''' </summary>
    Private rstrImpFileRowData() As String
    ''' <summary>
    ''' Columns of one split line, rebuilt by Get_FileRowData for every line it parses.
    ''' </summary>
    Private rstrFileColValue() As String
    ''' <summary>
    ''' Both patch fields are overwritten by every non-empty data line ReadFile_PatchTxt parses, so
    ''' the file's last such line decides them.
    ''' </summary>
    Private updpPatchUpDateTime As String = ""  '-- パッチファイル配布更新日時
    Private updpPatchVerNo As String = ""  '-- パッチファイルバージョン番号

    Private clsFuncChar As New Cls_FuncChar

    ''' <summary>
    ''' Holds column 0 of the last parsed data line; Check_NewUpdatePatch rereads the file, so a
    ''' value set here is replaced whenever that read finds a non-empty data line.
    ''' </summary>
    Property pmPatchVerNo() As String
        Get
            Return updpPatchVerNo
        End Get
        Set(value As String)
            updpPatchVerNo = value
        End Set
    End Property

    Property pmPatchUpDateTime() As String
        Get
            Return updpPatchUpDateTime
        End Get
        Set(value As String)
            updpPatchUpDateTime = value
        End Set
    End Property

    Function Check_NewUpdatePatch() As Boolean
        '-- 更新パッチが存在するかの確認

        On Error GoTo LABEL_ERROR

        ' Stays False unless the downloaded version is numerically greater, so an equal version
        ' reports no patch.
        Dim bolPatchExsitFlag As Boolean = False

        Dim strTxtFileName As String = ""
        Dim strMsgText As String = ""
        Dim strNowVerNo As String = ""
        Dim strCheckVerNo As String = ""

        ' The local copy uses the same file name that is requested from the server.
        strTxtFileName = bellatraOrcaLinkPath & cnBELLATRA_ORCA_UPDATE_PATCH_INF_TXT_FILE_NAME

        '-- 更新パッチ定義ファイルをダウンロード
        If Download_PacthTxtFile(strTxtFileName) = False Then
            ' Download_PacthTxtFile has already shown its own message, so none is added here.
            Return False
        End If

        '-- 更新パッチTXTファイルを読み込んで判定
        If ReadFile_PatchTxt(strTxtFileName) = False Then
            '-- エラー
            strMsgText = strOnErrMsgText
            ' strOnErrMsgText is filled only when reading threw; a False caused by an empty file
            ' falls back to the generic text.
            If strOnErrMsgText = "" Then
                strMsgText = "パッチ定義ファイルの読み込みに失敗しました"
            End If
            MsgBox(strMsgText, vbExclamation, "エラーメッセージ")
            Return False
        End If

        ' A file with only its header line still reads as success and leaves the version
        ' unchanged; if nothing was stored before, it is empty and the check stops here.
        If updpPatchVerNo = "" Then
            MsgBox("バージョン番号の取得に失敗しました", vbExclamation, "エラーメッセージ")
            Return False
        End If

        '-- プログラム実行バージョン番号と比較
        With clsFuncChar
            ' Dots are removed so both versions compare as whole numbers; for example, 2.01.00
            ' becomes 20100, which exceeds 20003 from 2.00.03 and gives True.
            strNowVerNo = .Change_CharToChar(updpPatchVerNo, ".", "")
            strCheckVerNo = .Change_CharToChar("2.00.03", ".", "")
        End With

        ' A version that is not numeric makes CLng raise, which jumps to LABEL_ERROR.
        If CLng(strNowVerNo) > CLng(strCheckVerNo) Then
            bolPatchExsitFlag = True
        End If

        Return bolPatchExsitFlag

' After ShowMsg_OnError the function ends without a Return, so the result is the Boolean default,
' False.
LABEL_ERROR:
        ShowMsg_OnError(Err.Number, Err.Description, "Check_NewUpdatePatch")
    End Function

    Private Function Download_PacthTxtFile(strDownloadFile As String) As Boolean
        '-- 更新パッチ定義ファイルをダウンロード

        On Error GoTo LABEL_ERROR

        Dim strDownLoadURL As String = ""
        strDownLoadURL = strDownloadsFolderUrl & cnBELLATRA_ORCA_UPDATE_PATCH_INF_TXT_FILE_NAME

        ' An old copy is deleted first, so the Dir check after the download proves that this
        ' download wrote the file.
        If Dir(strDownloadFile) <> "" Then
            My.Computer.FileSystem.DeleteFile(strDownloadFile)
        End If

        ' ServicePointManager.SecurityProtocol is process-wide, so TLS 1.2 stays set for every
        ' later request in the process, the zip download included.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        ' Arguments are an empty user name and password, a progress dialog shown, a 10000 ms
        ' timeout, overwrite allowed, and no exception when the user cancels; because a cancel
        ' raises nothing, the existence check follows.
        My.Computer.Network.DownloadFile(strDownLoadURL, strDownloadFile, "", "", True, 10000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
        If Dir(strDownloadFile) = "" Then
            MsgBox("更新パッチ定義ファイルのダウンロードに失敗しました", vbExclamation, "エラーメッセージ")
            Return False
        End If
        Return True

LABEL_ERROR:
        ShowMsg_OnError(Err.Number, Err.Description, "Download_PacthTxtFile")
    End Function

    Private Sub Clear_FileColValue()
        '-- カラム配列コンテナをクリア
        On Error GoTo LABEL_ERROR

        Dim ii As Integer = 0

        ' Resets to 1000 empty slots, more than the 201 columns Get_FileRowData can fill, so no
        ' value from a previous line remains.
        ReDim rstrFileColValue(999)
        For ii = 0 To 999
            rstrFileColValue(ii) = ""
        Next

LABEL_ERROR:
    End Sub

    ''' <summary>
    ''' Splits one line on commas into rstrFileColValue, removing every double quote and the outer
    ''' spaces from each column, and returns the last filled index plus one. Example: A1, "B2"
    ''' stores A1 at 0 and B2 at 1 and returns 2; A1, with nothing after the comma stores an empty
    ''' column 1 and also returns 2. An error reaches LABEL_ERROR and returns 0.
    ''' </summary>
    Private Function Get_FileRowData(ByVal strRow As String) As Integer
        '-- テキストファイルの1行を該当配列に格納

        On Error GoTo LABEL_ERROR

        Dim ii As Integer = 0
        Dim lngHit As Integer = 0
        Dim lngLp As Integer = 0
        Dim strCol As String = ""
        Dim intLen As Integer = 0
        Dim bolBrackets As Boolean = False

        Clear_FileColValue()

        lngLp = 1
        ' At most 201 columns, indexes 0 to 200, are read; anything beyond them on the line is
        ' ignored.
        For ii = 0 To 200
            '-- カンマで項目区切り

            lngHit = InStr(lngLp, strRow, ",")
            If lngHit > 0 Then
                strCol = Mid(strRow, lngLp, (lngHit - lngLp))

                '-- ダブルクォーテーション(")を" "とするフォーマット項目を解析
                '-- ・CSV形式ファイルの内容を""を外した状態に文字列に置換
                '--   例： "ポータビリティ対応事業実行団体名"　を　ポータビリティ対応事業実行団体名　に置き換える
                bolBrackets = False
                ' The replacement repeats until no double quote is left in the column.
                Do Until bolBrackets
                    If InStr(1, strCol, """", vbTextCompare) > 0 Then
                        strCol = clsFuncChar.Change_CharToChar(strCol, """", "")
                    Else
                        bolBrackets = True
                    End If
                Loop

                rstrFileColValue(ii) = RTrim(LTrim(strCol))
                ' The next search starts just after the comma just found.
                lngLp = lngHit + 1
            Else
                '-- 最後のカラム項目
                intLen = Len(strRow) - lngLp + 1
                ' When the line ends in a comma, nothing follows it, so the last column is stored
                ' empty.
                If intLen < 1 Then
                    rstrFileColValue(ii) = ""
                    Exit For
                End If
                strCol = Mid(strRow, lngLp, intLen)

                '-- ダブルクォーテーション(")を" "とするフォーマット項目を解析
                '-- ・CSV形式ファイルの内容を""を外した状態に文字列に置換
                '--   例： "ポータビリティ対応事業実行団体名"　を　ポータビリティ対応事業実行団体名　に置き換える
                If InStr(1, strCol, """", vbTextCompare) > 0 Then
                    strCol = clsFuncChar.Change_CharToChar(strCol, """", "")
                End If

                rstrFileColValue(ii) = RTrim(LTrim(strCol))
                Exit For
            End If

        Next
        '-- 戻り
        Return ii + 1

LABEL_ERROR:
    End Function

    ''' <summary>
    ''' Reads the whole file as UTF-8 into rstrImpFileRowData and returns the line count, or -1 with
    ''' the exception message in strOnErrMsgText. With slots 0 to 99, a 101st line raises an
    ''' out-of-range error that the Catch turns into -1.
    ''' </summary>
    Private Function OpenFile_TextFile(strTxtFileName As String) As Long
        '-- テキストファイルを開いて中身を配列コンテナに格納

        Dim lngReadCount As Long = 0   '-- 最終格納レコードのポインター数（＝レコード数）
        Dim strTextLine As String = ""
        Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8

        ReDim rstrImpFileRowData(99)

        Try
            ' Using closes the reader even when the Catch returns early.
            Using reader As New System.IO.StreamReader(strTxtFileName, enc)
                strTextLine = reader.ReadLine

                '-- テキストファイルから１行づつデータを読込み
                Do While Not (strTextLine Is Nothing)

                    '-- 読み込んだデータを配列変数に格納
                    rstrImpFileRowData(lngReadCount) = strTextLine
                    lngReadCount = lngReadCount + 1
                    strTextLine = reader.ReadLine
                Loop
            End Using
        Catch ex As Exception
            strOnErrMsgText = ex.Message
            Return (-1)
        End Try

        '-- 結果取得数を戻り値
        Return lngReadCount

    End Function

    ''' <summary>
    ''' Stores columns 0 and 1 of the definition file's data lines as the version and distribution
    ''' time. Returns False for a read error or a file with no lines, and True otherwise, even when
    ''' only the header line exists.
    ''' </summary>
    Private Function ReadFile_PatchTxt(strTxtFileName As String) As Boolean
        '-- 更新パッチ定義ファイルをTXTファイル読込み

        On Error GoTo LABEL_ERROR

        Dim lngReadCount As Long = 0      '-- 最終格納レコードのポインター数（＝レコード数）
        Dim ii As Integer = 0
        Dim strLineData As String = ""

        '-- パッチ定義ファイルを開いて、初期化済み配列にデータを格納（件数を戻り値）
        lngReadCount = OpenFile_TextFile(strTxtFileName)

        '-- パッチ定義ファイルのデータを取得
        If lngReadCount <> -1 Then
            ' Zero lines and a read error both return False; only the -1 case leaves a message in
            ' strOnErrMsgText.
            If lngReadCount = 0 Then
                '-- データ読込レコード数が０件
                GoTo LABEL_EXIT
            Else
                '-- データ読込レコード数を処理件数に設定
                GoTo LABEL_NEXT
            End If
        Else
            '-- レコード取得エラー
            Return False
        End If

LABEL_EXIT:
        '-- データが０件であれば戻り
        Return False

LABEL_NEXT:
        ' Index 0 is the header and is skipped, as are blank lines; each other line overwrites
        ' both fields. With a header, then 2.00.04,... and 2.00.05,..., the result is 2.00.05.
        For ii = 0 To (lngReadCount - 1)

            '-- １行目を無視(Index=0)
            If ii <> 0 Then
                '-- 表示空白行の飛ばし
                strLineData = rstrImpFileRowData(ii)
                If strLineData <> "" Then
                    '-- row全カラムを指定配列に格納
                    If Get_FileRowData(strLineData) Then
                        updpPatchVerNo = rstrFileColValue(0)
                        updpPatchUpDateTime = rstrFileColValue(1)
                    Else
                        Continue For
                    End If
                Else
                    Continue For
                End If
            End If

        Next
        Return True

LABEL_ERROR:
        ShowMsg_OnError(Err.Number, Err.Description, "ReadFile_PatchTxt")
    End Function

    ''' <summary>
    ''' Follows the same pattern as Download_PacthTxtFile for the patch zip, with a 20000 ms
    ''' timeout; no protocol is set here, so the process-wide value last set applies.
    ''' </summary>
    Private Function Download_PacthZipFile(strDownloadFile As String) As Boolean
        '-- 更新パッチ(Zipファイル)をダウンロード

        On Error GoTo LABEL_ERROR

        Dim strDownLoadURL As String = ""
        strDownLoadURL = strDownloadsFolderUrl & cnBELLATRA_ORCA_UPDATE_PATCH_ZIP_FILE_NAME

        If Dir(strDownloadFile) <> "" Then
            My.Computer.FileSystem.DeleteFile(strDownloadFile)
        End If

        My.Computer.Network.DownloadFile(strDownLoadURL, strDownloadFile, "", "", True, 20000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
        If Dir(strDownloadFile) = "" Then
            MsgBox("更新パッチ圧縮ファイルのダウンロードに失敗しました", vbExclamation, "エラーメッセージ")
            Return False
        End If
        Return True

LABEL_ERROR:
        ShowMsg_OnError(Err.Number, Err.Description, "Download_PacthZipFile")
    End Function

    ''' <summary>
    ''' Recreates the PatchArchives folder under bellatraOrcaLinkPath and extracts the downloaded
    ''' zip into it.
    ''' </summary>
    Private Function UnZip_PatchFiles(strZipFilePath As String) As Boolean
        '-- ダウンロード更新パッチZipファイルを PatchArchivesフォルダに解凍

        On Error GoTo LABEL_ERROR

        Dim strPatchArchivesDir As String = bellatraOrcaLinkPath & "PatchArchives"

        ' ExtractToDirectory throws when a target file already exists, so earlier contents are
        ' removed first; they go to the recycle bin with all dialogs shown, and a user cancel is
        ' ignored rather than raised.
        If Dir(strPatchArchivesDir, vbDirectory) <> "" Then
            '-- 'PatchArchives'フォルダがあればごみ箱に削除
            My.Computer.FileSystem.DeleteDirectory(strPatchArchivesDir, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
        End If
        ' CreateDirectory does nothing when the folder still exists.
        My.Computer.FileSystem.CreateDirectory(strPatchArchivesDir)
        System.IO.Compression.ZipFile.ExtractToDirectory(strZipFilePath, strPatchArchivesDir)
        Return True

LABEL_ERROR:
        ShowMsg_OnError(Err.Number, Err.Description, "UnZip_PatchFiles")
    End Function

    ''' <summary>
    ''' Each step returns False before the next one runs. The patch executable is looked up directly
    ''' in bellatraOrcaLinkPath, not in PatchArchives. No version check is made here; that is left
    ''' to Check_NewUpdatePatch.
    ''' </summary>
    Function UpdateStart_NewPatch() As Boolean
        '-- 更新パッチの適用

        On Error GoTo LABEL_ERROR

        Dim strZipFilePath As String = ""
        Dim strExeFilePath As String = ""
        strExeFilePath = bellatraOrcaLinkPath & cnBELLATRA_ORCA_PATCH_UPDATE_EXE

        '-- 更新パッチ圧縮ファイルのダウンロード
        strZipFilePath = bellatraOrcaLinkPath & cnBELLATRA_ORCA_UPDATE_PATCH_ZIP_FILE_NAME
        If Download_PacthZipFile(strZipFilePath) = False Then
            Return False
        End If

        '-- ZipファイルをPatchArchives以下に解凍
        If UnZip_PatchFiles(strZipFilePath) = False Then
            Return False
        End If

        '-- Patch更新適用EXEを実行
        If Dir(strExeFilePath) = "" Then
            MsgBox("パッチ適用の実行ファイルが見つかりませんでした", vbExclamation, "エラーメッセージ")
            Return False
        End If

        ' Shell starts the executable without waiting, minimized with focus; Application.Exit then
        ' asks all forms to close and returns, so Return True still runs.
        Shell(strExeFilePath, AppWinStyle.MinimizedFocus)
        Application.Exit()
        Return True

LABEL_ERROR:
        ShowMsg_OnError(Err.Number, Err.Description, "UpdateStart_NewPatch")
    End Function

End Class
