''' <summary>
''' Windows Forms dialog that shows and edits the link options, reading them from and writing them
''' to the registry. On load it first fills the two combo boxes with fixed id/name tables, then
''' reads option items 1 to 100 through clsGetRegOption and places each known item in its control.
''' OK runs Check_InputData, and only when every check passes does SaveRegData_Option copy each
''' value into udtOrcaLinkOption and write it under HKEY_CURRENT_USER\Software\ObneBex, protecting
''' the two secret values first. The SSL checkbox decides both which certificate controls are
''' enabled and whether certificate values are loaded and kept.
''' </summary>
Public Class Frm_Option
    '設定(オプションメニュー)
    Private clsGetRegOption As New Cls_GetRegistOption

    ''' <summary>
    ''' The combo boxes are bound before the registry values load, so setting SelectedValue has a
    ''' list to match against.
    ''' </summary>
    Private Sub Frm_Option_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo L0

        'コンボボックスの初期化処理
        Init_ComboBox()

        'レジストの取得
        Call LoadRegData_Option()

        Exit Sub
L0:
        ' Any runtime error in either step ends the load and is reported under this routine's
        ' name.
        Call ShowMsg_OnError(Err.Number, Err.Description, "Frm_Option_Load")
    End Sub

    Private Sub Init_ComboBox()
        On Error GoTo L0

        '[Cmb_OrcaOperationType]にListを設定
        AddCmb_OrcaOperationType()

        '[Cmb_BellatraLinkMode]にListを設定
        AddCmb_BellatraLinkMode()

        Exit Sub
' Errors here end the routine without a message, so a combo box may be left without its list.
L0:
    End Sub

    ''' <summary>
    ''' The DataTable columns are added without a type, so they are String columns: ids are stored
    ''' as "0", "1" and "2", and SelectedValue returns those strings.
    ''' </summary>
    Private Sub AddCmb_OrcaOperationType()
        On Error GoTo L0

        Dim intIni As Integer = 0
        Dim intDtValueId As Integer = 0
        Dim strDtValueName As String = ""
        With Cmb_OrcaOperationType
            Dim l_dt As New DataTable()
            l_dt.Columns.Add("id")
            l_dt.Columns.Add("name")

            'Cmb_OrcaOperationType=ORCAの運用方式
            .Items.Clear()
            '先頭は「(未選択)」を追加
            Dim dr As DataRow = l_dt.NewRow()
            ' Id 0 is the "(未選択)" placeholder, which Check_InputData rejects by its index 0.
            dr("id") = 0
            dr("name") = "(未選択)"
            l_dt.Rows.Add(dr)

            ' Each pass maps the counter to a fixed id and label. A counter with no Case keeps id
            ' 0 and is skipped by the test below, so the placeholder stays the only id 0 row.
            For intIni = 1 To 2
                intDtValueId = 0
                strDtValueName = ""
                Select Case intIni
                    Case 1
                        intDtValueId = 1
                        strDtValueName = "オンプレ (院内設置型)"

                    Case 2
                        intDtValueId = 2
                        strDtValueName = "クラウド"

                End Select
                If Not intDtValueId = 0 Then
                    dr = l_dt.NewRow()

                    dr("id") = intDtValueId
                    dr("name") = strDtValueName
                    l_dt.Rows.Add(dr)

                End If
            Next

            ' Binding happens after every row is added. The display text comes from "name" and the
            ' stored value from "id".
            .DataSource = l_dt
            .DisplayMember = "name"
            .ValueMember = "id"
            ' The placeholder is selected by default and stays selected unless LoadRegData_Option
            ' finds a numeric stored value.
            .SelectedIndex = 0
        End With
        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' Unlike the operation type list, this list has no placeholder row: id 0 is itself a real
    ''' choice, port link, and is selected by default.
    ''' </summary>
    Private Sub AddCmb_BellatraLinkMode()
        On Error GoTo L0

        Dim intIni As Integer = 0
        Dim intDtValueId As Integer = 0
        Dim strDtValueName As String = ""

        With Cmb_BellatraLinkMode
            Dim l_dt As New DataTable()
            l_dt.Columns.Add("id")
            l_dt.Columns.Add("name")

            'Cmb_BellatraLinkMode=AHISとの連携方法
            .Items.Clear()

            For intIni = 1 To 2
                intDtValueId = 0
                strDtValueName = ""
                Select Case intIni
                    Case 1
                        intDtValueId = 0
                        strDtValueName = "ポート連携(規定値)"

                    Case 2
                        intDtValueId = 1
                        strDtValueName = "コマンドファイル連携"

                End Select
                Dim dr As DataRow = l_dt.NewRow()

                dr("id") = intDtValueId
                dr("name") = strDtValueName
                l_dt.Rows.Add(dr)

            Next

            .DataSource = l_dt
            .DisplayMember = "name"
            .ValueMember = "id"
            .SelectedIndex = 0
        End With
        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' Closes without saving. Values that LoadRegData_Option already wrote into udtOrcaLinkOption,
    ''' such as the link start date, stay as loaded.
    ''' </summary>
    Private Sub Cmd_Cancel_Click(sender As Object, e As EventArgs) Handles Cmd_Cancel.Click
        On Error GoTo L0

        Me.Close()

        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' The three certificate controls follow the checkbox. Disabling them keeps their text, and
    ''' that text is still written on save.
    ''' </summary>
    Private Sub ChkedOnOff_CloudSslAuth()
        On Error GoTo L0

        Dim blnFlgSts As Boolean
        blnFlgSts = Chk_CloudSslAuthFlag.Checked

        Txt_SslCertFile.Enabled = blnFlgSts
        Cmd_OpenFile_SslCertFile.Enabled = blnFlgSts
        Txt_SslCertFilePasswd.Enabled = blnFlgSts

        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' This runs only on a user click. The load routine sets Checked in code and then calls
    ''' ChkedOnOff_CloudSslAuth itself.
    ''' </summary>
    Private Sub Chk_CloudSslAuthFlag_Click(sender As Object, e As EventArgs) Handles Chk_CloudSslAuthFlag.Click
        On Error GoTo L0

        Call ChkedOnOff_CloudSslAuth()

        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' Every index from 1 to 100 is read. Only indexes that equal a tpORCA_REG_OPTION_ITEM_ID
    ''' member are used, and any other value read is ignored.
    ''' </summary>
    Private Sub LoadRegData_Option()
        On Error GoTo L0

        Dim i As Integer = 0
        Dim strRegVal As String = ""
        Dim bolRegVal As Boolean = False

        For i = 1 To 100    '規定数
            strRegVal = clsGetRegOption.Get_OptionItemRegData(i)
            Select Case i
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_HOST_URL
                    If strRegVal = "" Then
                        strRegVal = "https://"
                    End If
                    Me.Txt_BellatraSvrHostUrl.Text = strRegVal
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_LINK_MODE
                    If IsNumeric(strRegVal) Then
                        ' The stored text, for example "1", is matched against the string ids of
                        ' the bound list. Non-numeric text leaves the default selection.
                        Me.Cmb_BellatraLinkMode.SelectedValue = strRegVal
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_OPERA_TYPE
                    If IsNumeric(strRegVal) Then
                        Me.Cmb_OrcaOperationType.SelectedValue = strRegVal
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_LINKSTARTDATE
                    ' A valid date updates both udtOrcaLinkOption and the picker. Otherwise only
                    ' the structure gets today's date, and the picker keeps its own initial value.
                    With udtOrcaLinkOption
                        If IsDate(strRegVal) Then
                            .strLinkStartDate = strRegVal
                            Me.Dat_LinkStartDate.Value = CDate(strRegVal)

                        Else
                            .strLinkStartDate = Format(Now(), "yyyy/MM/dd")

                        End If
                    End With

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_SERV_ADDRESS
                    Me.Txt_OrcaSvrAddress.Text = strRegVal

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PORT_NO
                    Me.Txt_PortNo.Text = strRegVal

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_NAME
                    Me.Txt_AuthUserName.Text = strRegVal

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_SCRT
                    Me.Txt_AuthUserPasswd.Text = strRegVal

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_AUTH_FLG
                    If IsNumeric(strRegVal) Then
                        ' Only a value that CInt turns into 1 means True. For example, "1" or
                        ' "1.4" gives True, while "0" or "2" gives False.
                        bolRegVal = IIf(CInt(strRegVal) = 1, True, False)
                    Else
                        bolRegVal = False
                    End If
                    Me.Chk_CloudSslAuthFlag.Checked = bolRegVal
                    ' Setting Checked in code does not raise the Click handler, so the enable
                    ' state is applied here directly.
                    Call ChkedOnOff_CloudSslAuth()

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE
                    ' The certificate file and password are filled only if the checkbox is already
                    ' checked when their item id is reached in the loop, so they depend on the
                    ' flag's id coming earlier.
                    If Me.Chk_CloudSslAuthFlag.Checked = True Then
                        Me.Txt_SslCertFile.Text = strRegVal
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE_SCRT
                    If Me.Chk_CloudSslAuthFlag.Checked = True Then
                        Me.Txt_SslCertFilePasswd.Text = strRegVal
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PAT_NO_KETA
                    If IsNumeric(strRegVal) Then
                        Me.Txt_PaNoKeta.Text = strRegVal
                    Else
                        ' Defaults used when the stored value is missing or not numeric: 5 digits
                        ' here, and 10, 30 and 1 seconds below. The Integer is converted to text
                        ' on assignment.
                        Me.Txt_PaNoKeta.Text = 5
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUT_LINK_MODE
                    If IsNumeric(strRegVal) Then
                        bolRegVal = IIf(CInt(strRegVal) = 1, True, False)
                    Else
                        bolRegVal = False
                    End If
                    Me.Chk_OpAct_LinkGetPatient.Checked = bolRegVal

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_LINK_STEP
                    If IsNumeric(strRegVal) Then
                        Me.Txt_WatchingOrcaApiSec.Text = strRegVal
                    Else
                        Me.Txt_WatchingOrcaApiSec.Text = 10
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_TIMEOUT_SEC
                    If IsNumeric(strRegVal) Then
                        Me.Txt_TimeoutSec.Text = strRegVal
                    Else
                        Me.Txt_TimeoutSec.Text = 30
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_WATCHING_BELLATRA_EVENT_STEP
                    If IsNumeric(strRegVal) Then
                        Me.Txt_ApiEventWatchingSec.Text = strRegVal
                    Else
                        Me.Txt_ApiEventWatchingSec.Text = 1
                    End If

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_EVENT_API_CALL_EXNOT_CMD
                    If IsNumeric(strRegVal) Then
                        bolRegVal = IIf(CInt(strRegVal) = 1, True, False)
                    Else
                        bolRegVal = False
                    End If

                    Me.Chk_ApiEventOpExNotCmdContinue.Checked = bolRegVal

            End Select
        Next

        Exit Sub
L0:
        ' An error stops the loop, so items with higher ids keep whatever the designer gave them.
        Call ShowMsg_OnError(Err.Number, Err.Description, "LoadRegData_Option")
    End Sub

    ''' <summary>
    ''' The chosen path is not checked here. Check_InputData checks that the file exists when OK is
    ''' pressed.
    ''' </summary>
    Private Sub Cmd_OpenFile_SslCertFile_Click(sender As Object, e As EventArgs) Handles Cmd_OpenFile_SslCertFile.Click
        On Error GoTo L0

        ' Cancelling the dialog returns "", which leaves any path already in the box.
        Dim strFileName As String = openFile_SelectFileName()
        If strFileName <> "" Then Me.Txt_SslCertFile.Text = strFileName

        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' Returns the selected path. It returns "" when the dialog is cancelled or when an exception
    ''' is caught and reported.
    ''' </summary>
    Private Function openFile_SelectFileName() As String
        Dim strRetVal As String = ""
        Try
            Using ofd As New OpenFileDialog()
                'ダイアログのタイトル
                ofd.Title = "ファイルの選択"
                '存在しないファイルの名前が指定されたとき警告を表示する
                'デフォルトでTrueなので指定する必要はない
                ofd.CheckFileExists = True

                ''[ファイルの種類]に表示される選択肢を指定する
                ''指定しないとすべてのファイルが表示される
                ofd.Filter = _
                    "証明書ファイル|*.p12;*.crt|すべてのファイル|*.*"

                ''ダイアログを表示する
                If ofd.ShowDialog() = DialogResult.OK Then
                    ' FileName is the full path of the chosen file, and CheckFileExists makes the
                    ' dialog refuse names that do not exist.
                    strRetVal = ofd.FileName
                End If
            End Using
        Catch ex As Exception
            Call ShowMsg_OnError(Err.Number, Err.Description, "openFile_SelectFileName")
        End Try
        Return strRetVal
    End Function

    ''' <summary>
    ''' On a failed check the form stays open with the user's input intact.
    ''' </summary>
    Private Sub Cmd_Ok_Click(sender As Object, e As EventArgs) Handles Cmd_Ok.Click
        On Error GoTo L0

        If Check_InputData() = True Then
            ' SaveRegData_Option handles its own errors. Even if a write fails partway, the
            ' restart message still appears and the form still closes.
            Call SaveRegData_Option()
            MsgBox("設定を有効にするには今すぐプログラムを再起動する必要があります", vbInformation + vbOKOnly, "確認メッセージ")
            Me.Close()
        End If

        Exit Sub
L0:
    End Sub

    ''' <summary>
    ''' The checks run in screen order and stop at the first failure. A runtime error jumps to L0,
    ''' shows its message and returns the default, False.
    ''' </summary>
    Private Function Check_InputData() As Boolean
        ' Every branch shows its own message before returning, so the caller shows nothing
        ' further.
        On Error GoTo L0

        If Me.Txt_BellatraSvrHostUrl.Text = "" Then
            MsgBox("[AHISサーバーURL]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Microsoft.VisualBasic.Strings.Right(Me.Txt_BellatraSvrHostUrl.Text, 10) <> "/BELLATRA/" Then
            MsgBox("[AHISサーバーURL]の最後は必ず「/BELLATRA/」を設定する必要があります。", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        ' Index 0 is the placeholder row added by AddCmb_OrcaOperationType.
        If Me.Cmb_OrcaOperationType.SelectedIndex = 0 Then
            MsgBox("[運用方式]が選択されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        Else
            Dim operationType As Integer
            operationType = Me.Cmb_OrcaOperationType.SelectedValue
        End If

        If Me.Txt_OrcaSvrAddress.Text = "" Then
            MsgBox("[サーバー接続先]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Me.Txt_PortNo.Text = "" Then
            MsgBox("[ポート番号]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Me.Txt_AuthUserName.Text = "" Then
            MsgBox("[認証ユーザー名]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Me.Txt_AuthUserPasswd.Text = "" Then
            MsgBox("[認証パスワード]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Me.Chk_CloudSslAuthFlag.Checked Then
            If Me.Txt_SslCertFile.Text = "" Then
                MsgBox("[証明書ファイル名]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
                Return False
            Else
                ' Dir returns "" when no file matches the path, so a missing certificate is caught
                ' here instead of at connection time.
                If Dir(Me.Txt_SslCertFile.Text, FileAttribute.Normal) = "" Then
                    MsgBox("[証明書ファイル名]に設定されたファイルが見つかりませんでした", vbExclamation + vbOKOnly, "エラーメッセージ")
                    Return False
                End If
            End If

            If Me.Txt_SslCertFilePasswd.Text = "" Then
                MsgBox("[秘密鍵パスワード]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
                Return False
            End If
        End If

        ' The digit count only has to be numeric. It is not range-checked before the CInt in
        ' SaveRegData_Option.
        If Not IsNumeric(Me.Txt_PaNoKeta.Text) Then
            MsgBox("(ORCA)[患者番号の桁数]が正しく設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Not IsNumeric(Me.Txt_WatchingOrcaApiSec.Text) Then
            MsgBox("[更新データの監視間隔]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            ' A value outside Integer range makes CInt raise an overflow. That falls to L0, which
            ' shows the error and returns False.
            Return False
        ElseIf CInt(Me.Txt_WatchingOrcaApiSec.Text) < 3 Then
            ' The test is "< 3", so 3 itself is accepted. CInt rounds first, so "2.6" becomes 3
            ' and passes, but the text "2.6" is what gets written to the registry.
            MsgBox("[更新データの監視間隔]に3秒以下の数値は設定できません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Not IsNumeric(Me.Txt_TimeoutSec.Text) Then
            MsgBox("[タイムアウト秒数]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        ElseIf CInt(Me.Txt_TimeoutSec.Text) < 3 Then
            ' The same rule applies as for the watching interval: values that round to 3 or more
            ' pass.
            MsgBox("[タイムアウト秒数]に3秒以下の数値は設定できません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        If Not IsNumeric(Me.Txt_ApiEventWatchingSec.Text) Then
            MsgBox("[APIイベント監視間隔]が設定されていません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        ElseIf CInt(Me.Txt_ApiEventWatchingSec.Text) < 1 Then
            ' The minimum here is 1 second. For example, "0.4" rounds to 0 and is rejected.
            MsgBox("[APIイベント監視間隔]に1秒以下の数値は設定できません", vbExclamation + vbOKOnly, "エラーメッセージ")
            Return False
        End If

        Return True
L0:
        Call ShowMsg_OnError(Err.Number, Err.Description, "Check_InputData")
    End Function

    ''' <summary>
    ''' Each handled item sets strKoumokuVal, which is the text written to the registry, and also
    ''' updates the matching field of udtOrcaLinkOption, so the running program and the next start
    ''' see the same values.
    ''' </summary>
    Private Sub SaveRegData_Option()
        On Error GoTo L1

        'レジストの保存
        Dim strKey1 As String = "HKEY_CURRENT_USER\Software\ObneBex"

        Dim strKoumokuIdVal As String = ""
        Dim strKoumokuVal As String = ""
        Dim i As Integer = 0

        ' Items are written one at a time. An error jumps to L1 and ends the loop, so items with
        ' lower ids stay written and items with higher ids are not written.
        For i = 1 To 100    '規定数
            Select Case i
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_HOST_URL
                    strKoumokuVal = Me.Txt_BellatraSvrHostUrl.Text
                    udtOrcaLinkOption.strBellatraSvrHostUrl = strKoumokuVal
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_BELLATRA_LINK_MODE
                    ' SelectedValue is the string id from the bound table. It is stored as text
                    ' and converted with CInt for the structure.
                    strKoumokuVal = Me.Cmb_BellatraLinkMode.SelectedValue
                    udtOrcaLinkOption.intBellatraSvrLinkMode = CInt(strKoumokuVal)
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_OPERA_TYPE
                    strKoumokuVal = Me.Cmb_OrcaOperationType.SelectedValue
                    udtOrcaLinkOption.udtOrcaApiConfig.intOrcaOperationType = CInt(strKoumokuVal)
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_LINKSTARTDATE
                    ' The picker date is turned into text and parsed back under the current
                    ' culture, then written as "yyyy/MM/dd". The same text goes into both the
                    ' structure and the registry.
                    strKoumokuVal = Me.Dat_LinkStartDate.Value
                    strKoumokuVal = Format(Date.Parse(strKoumokuVal), "yyyy/MM/dd")
                    udtOrcaLinkOption.strLinkStartDate = strKoumokuVal
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_SERV_ADDRESS
                    strKoumokuVal = Me.Txt_OrcaSvrAddress.Text
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaSvrAddress = strKoumokuVal
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PORT_NO
                    strKoumokuVal = Me.Txt_PortNo.Text
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaPortNo = strKoumokuVal
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_NAME
                    strKoumokuVal = Me.Txt_AuthUserName.Text
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaAuthUserName = strKoumokuVal
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUTH_USER_SCRT
                    strKoumokuVal = Me.Txt_AuthUserPasswd.Text
                    udtOrcaLinkOption.udtOrcaApiConfig.strOrcaAuthUserPasswd = strKoumokuVal
                    ' The structure keeps the plain password for use at run time. Only the form
                    ' returned by Protect_OptionSecret is written to the registry.
                    strKoumokuVal = clsGetRegOption.Protect_OptionSecret(strKoumokuVal)
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_AUTH_FLG
                    ' IIf yields 1 or 0, which is stored as "1" or "0". This matches the load
                    ' side, which reads CInt = 1 as True.
                    strKoumokuVal = IIf(Me.Chk_CloudSslAuthFlag.Checked, 1, 0)
                    udtOrcaLinkOption.udtOrcaApiConfig.bolSslAuthMode = Me.Chk_CloudSslAuthFlag.Checked
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE
                    strKoumokuVal = Me.Txt_SslCertFile.Text
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If Me.Chk_CloudSslAuthFlag.Checked = True Then
                            .strSslAuthCertFileName = strKoumokuVal
                        Else
                            ' When SSL is off, the structure gets an empty file name, but the
                            ' registry still receives the text box contents. Load shows them again
                            ' only when the flag is on.
                            .strSslAuthCertFileName = ""
                        End If
                    End With
                Case tpORCA_REG_OPTION_ITEM_ID.OPT_SSL_CERT_FILE_SCRT
                    strKoumokuVal = Me.Txt_SslCertFilePasswd.Text
                    With udtOrcaLinkOption.udtOrcaApiConfig
                        If Me.Chk_CloudSslAuthFlag.Checked = True Then
                            .strSslAuthCertFilePasswd = strKoumokuVal
                        Else
                            .strSslAuthCertFilePasswd = ""
                        End If
                    End With
                    ' The certificate password is handled like the user password: the plain text
                    ' goes to the structure and the protected form goes to the registry.
                    strKoumokuVal = clsGetRegOption.Protect_OptionSecret(strKoumokuVal)

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_PAT_NO_KETA
                    strKoumokuVal = Me.Txt_PaNoKeta.Text
                    ' CInt rounds non-integer text, for example "5.5" becomes 6. A value outside
                    ' Integer range raises an error and goes to L1.
                    udtOrcaLinkOption.udtOrcaApiConfig.intOrcaPaNoKeta = CInt(strKoumokuVal)

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_AUT_LINK_MODE
                    strKoumokuVal = IIf(Me.Chk_OpAct_LinkGetPatient.Checked, 1, 0)
                    udtOrcaLinkOption.udtOrcaApiConfig.bolOpLinkGetPatientFlag = Me.Chk_OpAct_LinkGetPatient.Checked

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_LINK_STEP
                    strKoumokuVal = Me.Txt_WatchingOrcaApiSec.Text
                    ' The CInt conversions here and below already passed through Check_InputData,
                    ' so they overflow only if the text changed after validation.
                    udtOrcaLinkOption.udtOrcaApiConfig.intWatchingDataApiSec = CInt(strKoumokuVal)

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_ORCA_API_TIMEOUT_SEC
                    strKoumokuVal = Me.Txt_TimeoutSec.Text
                    udtOrcaLinkOption.udtOrcaApiConfig.intApiTimeoutSec = CInt(strKoumokuVal)

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_WATCHING_BELLATRA_EVENT_STEP
                    strKoumokuVal = Me.Txt_ApiEventWatchingSec.Text
                    udtOrcaLinkOption.udtOrcaApiConfig.intOpApiEventWatchingSec = CInt(strKoumokuVal)

                Case tpORCA_REG_OPTION_ITEM_ID.OPT_EVENT_API_CALL_EXNOT_CMD
                    strKoumokuVal = IIf(Me.Chk_ApiEventOpExNotCmdContinue.Checked, 1, 0)
                    udtOrcaLinkOption.udtOrcaApiConfig.bolOpApiEventOpExNotCmdContinueFlag = Me.Chk_ApiEventOpExNotCmdContinue.Checked

                Case Else
                    ' For an index with no item, this jumps straight to the loop's Next label,
                    ' skipping the registry write.
                    GoTo L0

            End Select
            ' An item whose registry value name comes back empty is kept in the structure but not
            ' written to the registry.
            strKoumokuIdVal = clsGetRegOption.Get_OptionItemIdToRegValName(i)
            If strKoumokuIdVal <> "" Then
                ' The value is written as a string. SetValue creates the key if it does not exist.
                My.Computer.Registry.SetValue(strKey1, strKoumokuIdVal, strKoumokuVal)
            End If
L0:
        Next

        Exit Sub
L1:
        ' The error message names this routine, but Cmd_Ok_Click still goes on to show the restart
        ' message.
        Call ShowMsg_OnError(Err.Number, Err.Description, "SaveRegData_Option")
    End Sub
End Class
