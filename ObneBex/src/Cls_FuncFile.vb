' Provides file helpers: file-name lookup, folder check, copy, delete, rename, HTTP download,
' extension extraction and shortcut creation. Each function catches failures with On Error instead
' of throwing. Six of the eight pass the error number, description and a method tag to
' ShowMsg_OnError, then run off the end. A Boolean function therefore reports False, and
' Find_FileName returns Nothing. Get_FileTypeStr returns "" on error, and Create_ShortcutFile
' returns False without a message. Delete_File and Rename_File use Find_FileName as their
' existence check, and Option Compare Text makes the = and InStr comparisons here text-based
' (case-insensitive).
Option Compare Text

Public Class Cls_FuncFile


    ''' <summary>
    '''   ファイル名を抽出
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <returns></returns>
    Public Function Find_FileName(ByVal strFileName As String) As String

        ' An empty name and a missing file both give "", so callers treat "" as "no such file";
        ' after a reported error the result is Nothing, which VB's = also treats as equal to "".
        On Error GoTo errHandler

        If strFileName = "" Then Return ""
        ' FileExists is also False for a folder, so a directory path returns "". For an existing
        ' file, DirectoryInfo.Name yields the last path segment, e.g. C:\work\a.txt gives a.txt.
        If My.Computer.FileSystem.FileExists(strFileName) = False Then Return ""
        '■ファイル名
        Return My.Computer.FileSystem.GetDirectoryInfo(strFileName).Name
        '=======================================================================
        Exit Function
        '-----------------------------------------------------------------------
errHandler:
        ShowMsg_OnError(Err.Number, Err.Description, "(Cls_FuncFile)-[Find_FileName]")
    End Function

    ''' <summary>
    '''   フォルダーパスの有効性チェック
    ''' </summary>
    ''' <param name="strPath"></param>
    ''' <returns></returns>
    Public Function Check_FolderPath(strPath As String) As Boolean

        On Error GoTo errHandler

        If My.Computer.FileSystem.DirectoryExists(strPath) = False Then Return False
        Return True
' This label follows Return True directly, so it is reached only through an error; the function
' then ends with the default False.
errHandler:
        ShowMsg_OnError(Err.Number, Err.Description, "(Cls_FuncFile)-[Check_FolderPath]")
    End Function

    ''' <summary>
    '''   ファイルのコピー
    ''' </summary>
    ''' <param name="strCopyFile1"></param>
    ''' <param name="strCopyFile2"></param>
    ''' <returns></returns>
    Public Function Copy_File(ByVal strCopyFile1 As String, ByVal strCopyFile2 As String) As Boolean

        On Error GoTo errHandler

        ' Dir returns the matched name, or "" when the source is absent, so a missing source gives
        ' False with no message.
        If Dir(strCopyFile1) = "" Then Return False
        ' The True argument makes the copy overwrite an existing destination file instead of
        ' failing.
        My.Computer.FileSystem.CopyFile(strCopyFile1, strCopyFile2, True)
        Return True
        '=======================================================================
        Exit Function
        '-----------------------------------------------------------------------
errHandler:
        ShowMsg_OnError(Err.Number, Err.Description, "(Cls_FuncFile)-[Copy_File]")
    End Function

    ''' <summary>
    '''   ファイルの削除
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <returns></returns>
    Public Function Delete_File(ByVal strFileName As String) As Boolean
        On Error GoTo errHandler
        ' Only an existing file gets past this check (a folder path returns "" from
        ' Find_FileName); a failed delete is reported and yields False.
        If Find_FileName(strFileName) = "" Then Return False
        My.Computer.FileSystem.DeleteFile(strFileName)
        Return True

        Exit Function
errHandler:
        ShowMsg_OnError(Err.Number, Err.Description, "(Cls_FuncFile)-[Delete_File]")
    End Function

    ''' <summary>
    '''   　ファイル名変更
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <param name="strRenameFileName"></param>
    ''' <returns></returns>
    Public Function Rename_File(ByVal strFileName As String, ByVal strRenameFileName As String) As Boolean

        On Error GoTo errHandler

        ' RenameFile takes a bare new name in the same folder; a path in strRenameFileName raises,
        ' which is reported and yields False.
        If Find_FileName(strFileName) = "" Then Return False
        My.Computer.FileSystem.RenameFile(strFileName, strRenameFileName)
        Return True
        '=======================================================================
        Exit Function
        '-----------------------------------------------------------------------
errHandler:
        ShowMsg_OnError(Err.Number, Err.Description, "(Cls_FuncFile)-[Rename_File]")
    End Function

    ''' <summary>
    ''' 　ファイルダウンロード
    ''' </summary>
    ''' <param name="strHostFileUrl">ダウンロードファイルのURL</param>
    ''' <param name="strDownFileName">ダウンロード後ファイル名</param>
    ''' <returns></returns>
    Public Function Download_File(ByVal strHostFileUrl As String, ByVal strDownFileName As String) As Boolean
        ' Streams the HTTP response body into strDownFileName, creating or truncating that file;
        ' any failure in the request, the file creation or the copy is reported, and the open
        ' streams are closed before False is returned.
        On Error GoTo errHandler

        'ダウンロードファイルのストリームを作成
        Dim stDown As System.IO.Stream = CType(CType(System.Net.WebRequest.Create(strHostFileUrl), System.Net.HttpWebRequest).GetResponse(), System.Net.HttpWebResponse).GetResponseStream()

        '書き込むファイルストリームを作成
        Dim filStrmWrite As New System.IO.FileStream(strDownFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)

        '速度低下を防ぐため程良いサイズのバッファーを作成
        Dim bteBuffer(1024) As Byte

        '読込バイト数
        Dim intReadCount As Integer


        '一度に全部を読み中すことは出来ないため、数バイトずつ繰り返し読み書き
        Do
            ' VB sizes an array by its upper bound, so each Read asks for up to 1025 bytes; a read
            ' may return fewer, and only 0 means the response has ended.
            intReadCount = stDown.Read(bteBuffer, 0, bteBuffer.Length)
            '全部読み込み終わるとひとまず終了
            If intReadCount = 0 Then Exit Do
            ' Writing just intReadCount bytes keeps a short final read from copying stale bytes
            ' left in the buffer by the previous pass.
            filStrmWrite.Write(bteBuffer, 0, intReadCount)
        Loop

        '使ったストリームを閉じる
        filStrmWrite.Close()
        stDown.Close()

        ' By this point the file stream has been closed, which flushes its buffered bytes to disk.
        Return True

        '=======================================================================
        Exit Function
        '-----------------------------------------------------------------------
errHandler:
        ShowMsg_OnError(Err.Number, Err.Description, "(Cls_FuncFile)-[Download_File]")
        ' Either stream can still be Nothing if the error came before it was created, hence the
        ' checks.
        If filStrmWrite IsNot Nothing Then filStrmWrite.Close()
        If stDown IsNot Nothing Then stDown.Close()
        '-----------------------------------------------------------------------
    End Function

    ''' <summary>
    '''   拡張子抽出
    ''' </summary>
    ''' <param name="FName"></param>
    ''' <returns></returns>
    Public Function Get_FileTypeStr(ByVal FName As String) As String

        ' Finds the last dot by repeated InStr searches and returns the text after it. For
        ' "a.b.txt" (length 7), dots are found at 2 and then 4, so cnt is 4 and Right takes 7 - 4
        ' = 3 characters, "txt".
        On Error GoTo errHandler

        Dim i As Integer, p As Integer
        Dim cnt As Integer, EndP As Integer
        cnt = 0
        EndP = Len(FName)
        p = 1
        For i = 1 To EndP
            p = InStr(p, FName, ".")
            If p > 0 Then
                cnt = p
                p = p + 1
            Else
                ' When no further dot is found, setting i to EndP makes Next leave the loop; the
                ' For bound also caps the search at one pass per character.
                i = EndP
            End If
        Next


        ' With no dot the result is "", and a trailing dot as in "name." gives Right(FName, 0),
        ' which is also "".
        If cnt > 0 Then
            Return Right(FName, EndP - cnt)
        Else
            Return ""
        End If

        Exit Function
        '-----------------------------------------------------------------------
errHandler:
        ' Errors give "" here with no message, the same result as a name without an extension.
        Return ""
    End Function

    ''' <summary>
    ''' ショートカットファイルの生成
    ''' </summary>
    ''' <param name="strShortcutPath"></param>
    ''' <param name="strShortcutFileName"></param>
    ''' <param name="strLinkFilePath"></param>
    ''' <param name="strLinkFileOption"></param>
    ''' <param name="strIconFilePath"></param>
    ''' <param name="strWorkingPath"></param>
    ''' <returns></returns>
    Public Function Create_ShortcutFile(ByVal strShortcutPath As String,
                                        ByVal strShortcutFileName As String,
                                        ByVal strLinkFilePath As String,
                                        ByVal strLinkFileOption As String,
                                        ByVal strIconFilePath As String,
                                        ByVal strWorkingPath As String) As Boolean

        ' Writes a shortcut file at strShortcutPath combined with strShortcutFileName through a
        ' late-bound COM object created from a fixed CLSID. True means Save ran; any failure
        ' returns False without a message.
        On Error GoTo errHandler
        ' Declared without types, so both are Object and every member call below is bound at run
        ' time.
        Dim FilesWsh, Shortcut
        Dim strShortcutObject As String, strTargetPath As String

        'ショートカットファイル設定
        strShortcutObject = System.IO.Path.Combine(strShortcutPath, strShortcutFileName)

        'リンク先のパス
        strTargetPath = strLinkFilePath

        'オブジェクトの生成
        FilesWsh = Activator.CreateInstance(Type.GetTypeFromCLSID(New Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8")))

        ' IconLocation uses the "path,index" form, so the appended ",0" selects the first icon in
        ' strIconFilePath.
        With FilesWsh
            'ショートカット作成
            Shortcut = .CreateShortcut(strShortcutObject)
            'リンク先
            Shortcut.TargetPath = strTargetPath
            'アイコンファイルの指定
            Shortcut.IconLocation = strIconFilePath & ",0"
            '作業フォルダーの指定
            Shortcut.WorkingDirectory = strWorkingPath
            '引数の指定
            Shortcut.Arguments = strLinkFileOption
            Shortcut.Save()
            ' The shortcut object is released before the object that created it.
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(Shortcut)
        End With

        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(FilesWsh)

        Return True
        '=======================================================================
        Exit Function
        '-----------------------------------------------------------------------
errHandler:
        '-----------------------------------------------------------------------
    End Function

End Class
