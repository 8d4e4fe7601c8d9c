''' <summary>
''' Holds the entry point and the state the updater shares. Main refuses to run a second instance,
''' resolves the install folder into bellatraOrcaLinkPath from app settings or the built-in default,
''' and shows the hidden form whose Load does the update. ShowMsg_OnError is the common error box
''' called by every handler in both files.
''' </summary>
Module Mod_Common
    Public Const cnBELLATRA_ORCA_LINK_FOLDER_PATH As String = "C:\Quarirel\ObneBex\"

    '******************************************************************************
    '　機能：メイン処理
    '　引数：なし
    '　返値：なし 
    '******************************************************************************
    Public bellatraOrcaLinkPath As String = ""

    Public Sub Main()
        On Error GoTo ERR_HANDLER

        ' 多重起動チェック
        If System.Diagnostics.Process.GetProcessesByName _
            (System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
            ' GetProcessesByName counts this process too, so more than 1 means another updater is
            ' running, and this one quits without touching any files.
            Application.Exit()
        Else
            ' If returns the setting when the key is present and falls back to the constant only
            ' when it is Nothing; a configured value needs the same trailing backslash.
            bellatraOrcaLinkPath = If(System.Configuration.ConfigurationManager.AppSettings("BELLATRA_ORCA_LINK_FOLDER_PATH"), cnBELLATRA_ORCA_LINK_FOLDER_PATH)

            ' Form生成
            Dim frmMain As Frm_Main = New Frm_Main With {
                .Visible = False
            }

            ' ShowDialog blocks while the form's Load runs the whole update; Main then ends.
            frmMain.ShowDialog()
        End If
        Exit Sub

        ' err hundler
ERR_HANDLER:
        ' エラーログ表示
        ShowMsg_OnError(err.Number, err.Description, "Main")
        End

    End Sub

    '******************************************************************************
    '　機能：エラー発生時の処理
    '  引数：intErNo    [I/ ]:エラー番号
    '  　　：strErText  [I/ ]:エラーテキスト
    '  　　：strErrEvtName  [I/ ]:エラー発生場所
    '　返値：なし
    '******************************************************************************
    Public Function ShowMsg_OnError(intErNo As Integer, strErText As String, strErrEvtName As String) As Integer
        On Error GoTo ERR_HANDLER

        ' Returns the MsgBox button result; Chr(13) puts the number, the text and the location on
        ' separate lines.
        ShowMsg_OnError = MsgBox("エラー番号：" & intErNo & Chr(13) & "エラー内容：" & strErText _
                                 & Chr(13) & "エラー箇所：" & strErrEvtName, MsgBoxStyle.Exclamation, "予期しないエラー(RalroVel)")

        Exit Function

' An error while showing the box is swallowed and 0 is returned, so a handler that calls this
' function does not raise again.
ERR_HANDLER:
    End Function

End Module
