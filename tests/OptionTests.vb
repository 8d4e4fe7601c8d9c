''' <summary>The options dialog: saved from the first start, shown again and used after a restart.</summary>
Public Class OptionTests
    ''' <summary>
    ''' One fixed path shared by both runs of the first test, so the certificate name typed into the
    ''' dialog can be compared exactly with what ReloadAfterRestart reads back.
    ''' </summary>
    Private Shared ReadOnly certFile As String = Path.Combine(Path.GetTempPath(), "obnebex-test.p12")

    <Fact>
    Public Sub OptionsAreSavedShownAgainAndUsed()
        ' The file is written before either run, so the path typed into the dialog names a file
        ' that exists.
        File.WriteAllText(certFile, "certificate")
        ' The two runs use separate domains, and each domain starts from fresh statics, so the
        ' second run can only know the options through what the first run saved to the registry.
        RunInDomain(AddressOf SaveFromTheFirstStart)
        RunInDomain(AddressOf ReloadAfterRestart)
    End Sub

    Private Shared Sub SaveFromTheFirstStart()
        ' With no saved options, the program asks at start whether to open the options dialog, and
        ' answering Yes brings up Frm_Option.
        ClearOptions()
        StartProgram("obnebex.exe")
        AnswerMessage(DialogResult.Yes)
        Dim frmOption = WaitForm(Of Frm_Option)()
        ' Controls are filled through OnUi because they belong to the program's UI thread, not to
        ' the test thread.
        OnUi(Sub()
                 With frmOption
                     .Txt_BellatraSvrHostUrl.Text = "http://127.0.0.1:18001/BELLATRA/"
                     .Cmb_BellatraLinkMode.SelectedIndex = 1
                     .Cmb_OrcaOperationType.SelectedIndex = 2
                     .Dat_LinkStartDate.Value = New Date(2024, 4, 1)
                     .Txt_OrcaSvrAddress.Text = "127.0.0.1"
                     .Txt_PortNo.Text = "18000"
                     .Txt_AuthUserName.Text = "ormaster"
                     .Txt_AuthUserPasswd.Text = "secret"
                     ' ClickControl goes through OnClick as a mouse click would; the next assert
                     ' checks that the certificate fields became enabled as a result.
                     ClickControl(.Chk_CloudSslAuthFlag)
                     Assert.True(.Txt_SslCertFile.Enabled AndAlso .Txt_SslCertFilePasswd.Enabled)
                     .Txt_SslCertFile.Text = certFile
                     .Txt_SslCertFilePasswd.Text = "keypass"
                     .Txt_PaNoKeta.Text = "7"
                     .Txt_WatchingOrcaApiSec.Text = "3"
                     .Txt_TimeoutSec.Text = "15"
                     .Txt_ApiEventWatchingSec.Text = "2"
                     .Chk_ApiEventOpExNotCmdContinue.Checked = True
                 End With
             End Sub)
        ' OnUiLater is used because OK opens a modal message box; an Invoke would wait for that
        ' box to close, and the test thread could never answer it.
        OnUiLater(Sub() frmOption.Cmd_Ok.PerformClick())
        Assert.Equal("確認メッセージ: 設定を有効にするには今すぐプログラムを再起動する必要があります", AnswerMessage(DialogResult.OK))
        ' The passwords are not kept as typed; ReloadAfterRestart reads them back.
        Dim saved = Function(name As String) CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Obnebex", name, ""))
        ' Only containment is checked, so any stored form that does not embed the typed text
        ' passes.
        Assert.DoesNotContain("secret", saved("opOrcaAuthUserPasswd"))
        Assert.DoesNotContain("keypass", saved("opOrcaCloudSslCertFilePasswd"))
    End Sub

    Private Shared Sub ReloadAfterRestart()
        ' No ClearOptions here, so the program finds the first run's registry values and starts
        ' without the first-start question.
        StartProgram("obnebex.exe")
        Dim frmMain = WaitForm(Of Frm_Main)()
        Assert.True(StubProcess.UdpBound())   ' the options are read before the port link starts
        With udtOrcaLinkOption
            ' The fields are joined with "|" so one assert reports all of them; combo index 1
            ' becomes link mode 1, and the picked date comes back as the string "2024/04/01".
            Assert.Equal("http://127.0.0.1:18001/BELLATRA/|1|2024/04/01", .strBellatraSvrHostUrl & "|" & .intBellatraSvrLinkMode & "|" & .strLinkStartDate)
        End With
        With udtOrcaLinkOption.udtOrcaApiConfig
            ' Combo index 2 becomes operation type 2, port and digit count come back as text, the
            ' clicked SSL box gives True, and the patient checkbox, never touched, gives False.
            Assert.Equal("2|127.0.0.1|18000|ormaster|secret|True|" & certFile & "|keypass|7|False|3|15|2|True",
                         String.Join("|", .intOrcaOperationType, .strOrcaSvrAddress, .strOrcaPortNo, .strOrcaAuthUserName, .strOrcaAuthUserPasswd,
                                     .bolSslAuthMode, .strSslAuthCertFileName, .strSslAuthCertFilePasswd, .intOrcaPaNoKeta,
                                     .bolOpLinkGetPatientFlag, .intWatchingDataApiSec, .intApiTimeoutSec, .intOpApiEventWatchingSec,
                                     .bolOpApiEventOpExNotCmdContinueFlag))
        End With
        ' The click is not waited on, since opening the dialog may keep the UI thread busy.
        OnUiLater(Sub() frmMain.MnuTool_Option.PerformClick())
        Dim frmOption = WaitForm(Of Frm_Option)()
        ' OnUi(Of T) carries the function's value out through a captured local after the Invoke
        ' returns.
        Dim shown = OnUi(Function()
                             With frmOption
                                 ' The date is formatted explicitly, so the comparison does not
                                 ' depend on the culture's date format; Txt_SslCertFile.Enabled
                                 ' shows that a reloaded, checked SSL box also enables the
                                 ' certificate fields.
                                 Return String.Join("|", .Txt_BellatraSvrHostUrl.Text, .Cmb_BellatraLinkMode.SelectedIndex, .Cmb_OrcaOperationType.SelectedIndex,
                                                    .Dat_LinkStartDate.Value.ToString("yyyy-MM-dd"), .Txt_OrcaSvrAddress.Text, .Txt_PortNo.Text,
                                                    .Txt_AuthUserName.Text, .Txt_AuthUserPasswd.Text, .Chk_CloudSslAuthFlag.Checked, .Txt_SslCertFile.Enabled,
                                                    .Txt_SslCertFile.Text, .Txt_SslCertFilePasswd.Text, .Txt_PaNoKeta.Text, .Chk_OpAct_LinkGetPatient.Checked,
                                                    .Txt_WatchingOrcaApiSec.Text, .Txt_TimeoutSec.Text, .Txt_ApiEventWatchingSec.Text,
                                                    .Chk_ApiEventOpExNotCmdContinue.Checked)
                             End With
                         End Function)
        ' The dialog must show exactly what was typed, including both passwords in their typed
        ' form.
        Assert.Equal("http://127.0.0.1:18001/BELLATRA/|1|2|2024-04-01|127.0.0.1|18000|ormaster|secret|True|True|" & certFile & "|keypass|7|False|3|15|2|True", shown)
        ' Cancel is expected to close the dialog without a box, so a blocking OnUi is enough; the
        ' wait below polls Visible on the UI thread.
        OnUi(Sub() frmOption.Cmd_Cancel.PerformClick())
        Assert.True(WaitUntil(Function() Not OnUi(Function() frmOption.Visible)))
    End Sub

    <Fact>
    Public Sub EachRuleOfTheDialogRefusesWithItsOwnMessage()
        RunInDomain(AddressOf EachRuleRefuses)
    End Sub

    Private Shared Sub EachRuleRefuses()
        ' The default option set lets the program start without a question, and it puts valid
        ' values in the dialog, so each change below breaks one rule only.
        SaveOptions()
        StartProgram("obnebex.exe")
        Dim frmMain = WaitForm(Of Frm_Main)()
        OnUiLater(Sub() frmMain.MnuTool_Option.PerformClick())
        Dim frmOption = WaitForm(Of Frm_Option)()
        ' Applies one change on the UI thread, clicks OK without waiting, then answers the refusal
        ' box and returns its "caption: text".
        Dim refusal = Function(change As Action) As String
                          OnUi(change)
                          OnUiLater(Sub() frmOption.Cmd_Ok.PerformClick())
                          Return AnswerMessage(DialogResult.OK)
                      End Function
        Assert.Equal("エラーメッセージ: [AHISサーバーURL]の最後は必ず「/BELLATRA/」を設定する必要があります。",
                     refusal(Sub() frmOption.Txt_BellatraSvrHostUrl.Text = "http://127.0.0.1:18001/AHIS/"))
        ' The URL is set back first, so only the emptied password can trip a rule.
        Assert.Equal("エラーメッセージ: [認証パスワード]が設定されていません",
                     refusal(Sub()
                                 frmOption.Txt_BellatraSvrHostUrl.Text = "http://127.0.0.1:18001/BELLATRA/"
                                 frmOption.Txt_AuthUserPasswd.Text = ""
                             End Sub))
        ' The password is given a value again, so only the interval of 2 is left to be refused.
        Assert.Equal("エラーメッセージ: [更新データの監視間隔]に3秒以下の数値は設定できません",
                     refusal(Sub()
                                 frmOption.Txt_AuthUserPasswd.Text = "changed"
                                 frmOption.Txt_WatchingOrcaApiSec.Text = "2"
                             End Sub))
        OnUi(Sub() frmOption.Cmd_Cancel.PerformClick())
        ' The registry still holds the default password, so none of the refused OK clicks and not
        ' the Cancel saved anything.
        Assert.Equal("ormaster123", Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Obnebex", "opOrcaAuthUserPasswd", Nothing))
    End Sub
End Class
