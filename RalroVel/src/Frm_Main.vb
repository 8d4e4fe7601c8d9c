' Applies an update patch to the linked application and restarts it, with all the work done inside
' the hidden form's Load event. Load calls Check_PatchUpdate, which first requires the patch
' folder to exist. It then polls the process list until the linked application is gone, copies the
' patch files over the install folder, and relaunches the application only after a nonzero copy
' count. Each step reads the install folder from bellatraOrcaLinkPath, which Main sets before
' creating the form. A failed step stops the sequence with a message, so later steps run only
' after the earlier ones succeed.
Imports System.IO
Imports System.Threading

Public Class Frm_Main
    Const cnBELLATRA_ORCA_LINK_APPL_TASK_NAME As String = "ahislinkorca2"
    Const cnBELLATRA_ORCA_LINK_APPL_FILE_NAME As String = "obnebex.exe"
    Const cnBELLATRA_ORCA_LINK_PATCH_UPDATE_FILE_NAME As String = "RalroVel.exe"

    '******************************************************************************
    '　機能：起動時処理
    '　引数：sender     [I/ ]:システムパラメータ
    '     ：e          [I/ ]:システムパラメータ
    '　返値： 
    '******************************************************************************
    Private Sub Frm_Main_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Any error that escapes is shown, and then End stops the process at once instead of
        ' returning to ShowDialog.
        On Error GoTo ERR_HANDLER

        ' 更新パッチのチェック処理
        Call Check_PatchUpdate()

        ' 自分を終了
        Application.Exit()
        ' Exit is reached whether the update succeeded or stopped early, so the hidden form is
        ' never left waiting.
        Exit Sub
        '------------------------------

        ' err hundler
ERR_HANDLER:
        ShowMsg_OnError(err.Number, err.Description, "Frm_Main_Load")
        End

    End Sub

    '******************************************************************************
    '　機能：更新パッチのチェック処理
    '　引数：なし
    '　返値：なし
    '******************************************************************************
    Private Sub Check_PatchUpdate()

        Dim strPatchInstallFolderPath As String

        On Error GoTo ERR_HANDLER

        ' The path is joined without a separator, so bellatraOrcaLinkPath must end in a backslash;
        ' with the default constant this gives C:\Quarirel\ObneBex\PatchArchives.
        strPatchInstallFolderPath = bellatraOrcaLinkPath & "PatchArchives"
        ' Dir returns no name when the folder is absent, so the update stops before waiting on or
        ' copying anything.
        If Dir(strPatchInstallFolderPath, vbDirectory) = "" Then
            MsgBox("(更新パッチの)解凍先フォルダが見つかりませんでした", vbExclamation, "エラーメッセージ")
            Exit Sub
        End If

        ' obnebex のステイタスチェック
        If Check_BellatraOrcaLinkTaskStatus = True Then
            ' True means the process was still found after the wait, or that the check itself
            ' failed, so files the running application may hold are left untouched.
            MsgBox("BellatraOrca連携アプリの自動終了に失敗しました", vbInformation, "エラーメッセージ")
            Exit Sub
        End If

        ' パッチコピー処理
        If CopyFile_UpdatePatch(strPatchInstallFolderPath) = 0 Then
            MsgBox("更新パッチファイルのコピーに失敗しました", vbExclamation, "エラーメッセージ")
            Exit Sub
        End If

        ' プログラムの自動起動
        Call Shell(bellatraOrcaLinkPath & cnBELLATRA_ORCA_LINK_APPL_FILE_NAME, vbNormalFocus)

        ' This message appears only after Shell returned without raising an error.
        MsgBox("新しいプログラムへの更新が完了しました", vbInformation, "(ObneBex)更新完了メッセージ")
        Exit Sub

ERR_HANDLER:
        ShowMsg_OnError(err.Number, err.Description, "Check_PatchUpdate")

    End Sub

    '******************************************************************************
    '　機能：更新パッチのコピー処理
    '　引数：strFolderPath   [I/ ]:ファイルコピー元のフォルダパス 
    '　戻値：コピーしたファイル数 
    '******************************************************************************
    Private Function CopyFile_UpdatePatch(ByVal strFolderPath As String) As Integer

        Dim objFolderInfo As DirectoryInfo
        Dim objFileInfo As FileInfo
        Dim strFile As String
        Dim strFilePattern As String
        Dim intFileCnt As Integer
        Dim strCopySourceFilePath As String
        Dim strCopyDestFilePath As String

        On Error GoTo ERR_HANDLER

        objFolderInfo = New DirectoryInfo(strFolderPath)
        strFilePattern = "*.*"
        intFileCnt = 0

        ' GetFiles lists only top-level files, so subfolders inside the patch folder are not
        ' copied.
        For Each objFileInfo In objFolderInfo.GetFiles(strFilePattern)
            strFile = objFileInfo.Name

            ' Any name containing RalroVel.exe in any letter case is skipped so the running
            ' updater is not overwritten; RalroVel.exe.config also matches and is skipped.
            If InStr(1, strFile, cnBELLATRA_ORCA_LINK_PATCH_UPDATE_FILE_NAME, vbTextCompare) <= 0 Then
                strCopySourceFilePath = strFolderPath & "\" & strFile
                strCopyDestFilePath = bellatraOrcaLinkPath & "\" & strFile

                ' ファイルコピー
                My.Computer.FileSystem.CopyFile(strCopySourceFilePath, strCopyDestFilePath, True)
                intFileCnt = intFileCnt + 1
            End If
        Next

        CopyFile_UpdatePatch = intFileCnt
        Exit Function

ERR_HANDLER:
        ' The count of files already copied is dropped here and the function returns its default
        ' of 0, so a partial copy reports as a failure.
        ShowMsg_OnError(err.Number, err.Description, "CopyFile_UpdatePatch")
        Exit Function

    End Function

    '******************************************************************************
    '　機能：ObneBexタスクのステイタスチェック
    '　引数：なし
    '　返値：プロセス起動ステイタス　　true:起動中 
    '******************************************************************************
    Private Function Check_BellatraOrcaLinkTaskStatus() As Boolean
        Dim psCurrent() As Process
        Dim blnProcessStatus As Boolean
        Dim intMaxWaitSec As Integer
        Dim intWaitSec As Integer

        On Error GoTo ERR_HANDLER

        blnProcessStatus = False

        ' 指定数分、終了を待つ
        intMaxWaitSec = 10
        ' The loop polls once per second for up to 10 seconds, and each sleep comes before its
        ' check. For example, a process that exits during the fourth second ends the loop after
        ' four sleeps.
        For intWaitSec = 1 To intMaxWaitSec
            Thread.Sleep(1000)  ' １秒待つ

            ' obnebex が処理中の場合、完了を待つ
            blnProcessStatus = False

            psCurrent = System.Diagnostics.Process.GetProcesses
            For Each p As System.Diagnostics.Process In psCurrent
                ' The match is case-insensitive and by substring, so any process whose name
                ' contains the task name keeps the wait going.
                If InStr(p.ProcessName, cnBELLATRA_ORCA_LINK_APPL_TASK_NAME, vbTextCompare) > 0 Then
                    blnProcessStatus = True
                End If
            Next
            ' An early exit returns False; if all 10 passes still see the process, the last pass's
            ' True is returned.
            If blnProcessStatus = False Then
                Exit For
            End If
        Next

        Check_BellatraOrcaLinkTaskStatus = blnProcessStatus
        Exit Function

' Reaching here gives True, as if still running, so no file in use is overwritten.
ERR_HANDLER:
        ' 異常終了時の戻り　 judge －> true:起動中 false:未起動
        Check_BellatraOrcaLinkTaskStatus = True
    End Function

End Class
