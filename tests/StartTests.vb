''' <summary>ObneBex's start, its tray menu and its version window.</summary>
Public Class StartTests

    <Fact>
    Public Sub FirstStartAsksForTheOptions()
        RunInDomain(AddressOf FirstStartAsksForTheOptionsBody)
    End Sub

    Private Shared Sub FirstStartAsksForTheOptionsBody()
        ClearOptions()
        StartProgram("obnebex.exe")
        ' Answering No skips the dialog, and the main form still comes up with its tray icon
        ' visible.
        Assert.Equal("確認メッセージ: [オプション設定]を今すぐ設定しますか?", AnswerMessage(DialogResult.No))
        Assert.True(WaitForm(Of Frm_Main)().NotifyIcon1.Visible)
    End Sub

    <Fact>
    Public Sub SavedOptionsStartThePortLink()
        RunInDomain(AddressOf SavedOptionsStartThePortLinkBody)
    End Sub

    Private Shared Sub SavedOptionsStartThePortLinkBody()
        ' Saved options mean no first-start question, so the test only waits for the UDP listener
        ' to appear.
        SaveOptions()
        StartProgram("obnebex.exe")
        Assert.True(StubProcess.UdpBound())
    End Sub

    <Fact>
    Public Sub VersionWindowShowsTheVersionAndExitEnds()
        RunInDomain(AddressOf VersionWindowShowsTheVersionAndExitEndsBody)
    End Sub

    Private Shared Sub VersionWindowShowsTheVersionAndExitEndsBody()
        ClearOptions()
        StartProgram("obnebex.exe")
        ' The No answer clears the first-start question, so that the main form's menu can be
        ' reached.
        AnswerMessage(DialogResult.No)
        Dim frmMain = WaitForm(Of Frm_Main)()
        OnUi(Sub() frmMain.MnuTool_Version.PerformClick())
        Dim frmVersion = WaitForm(Of Frm_Version)()
        Assert.Contains("2.00.03", OnUi(Function() frmVersion.Lbl_Version.Text))
        OnUi(Sub() frmVersion.Cmd_Close.PerformClick())
        ' Waits for disposal rather than for hiding, since closing the version window must dispose
        ' it.
        Assert.True(WaitUntil(Function() frmVersion.IsDisposed))
        OnUi(Sub() frmMain.MnuTool_Exit.PerformClick())
        ' True only once the program's Main has returned after the exit menu.
        Assert.True(ProgramEnded())
    End Sub
End Class
