Imports System.IO.Compression
Imports ObneBex.Tests.StubProcess

''' <summary>The update: ObneBex checks and downloads the patch, RalroVel applies it.</summary>
Public Class UpdateTests
    ''' <summary>
    ''' A port of its own, apart from OrcaPort 18000 and AhisPort 18001.
    ''' </summary>
    Private Const SitePort As Integer = 18002

    ''' <summary>Installs both programs (as install.sh does) into $HOME/install/ and lays an empty update site.</summary>
    Private Shared Function Install() As String
        ' The trailing "/" lets later paths be built by plain concatenation, such as installDir &
        ' "obnebex.exe.config".
        Dim installDir = HomePath("install") & "/"
        ' Deleting and re-creating both folders gives each test an empty install and an empty
        ' site; an empty site is what makes the first check in NotNewerBody fail with 404.
        For Each folder In {installDir, HomePath("site")}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
            Directory.CreateDirectory(folder)
        Next
        Dim binDir = Path.GetDirectoryName(GetType(UpdateTests).Assembly.Location)
        Dim settings = "<configuration><appSettings><add key=""BELLATRA_ORCA_LINK_FOLDER_PATH"" value=""" & installDir & """ />" &
                       "<add key=""BELLATRA_ORCA_LINK_SUPPORT_DOWNLOADS_FOLDER_URL"" value=""http://127.0.0.1:" & SitePort & "/"" /></appSettings>"
        ' Copies every build output except the xunit and test assemblies. Config files get the
        ' appSettings block inserted right after the opening tag, because settings itself begins
        ' with "<configuration>"; for example "<configuration><startup/>" becomes
        ' "<configuration><appSettings>…</appSettings><startup/>".
        For Each file In Directory.GetFiles(binDir).Where(Function(f) Not Path.GetFileName(f).StartsWith("xunit") AndAlso Not Path.GetFileName(f).StartsWith("ObneBex.Tests"))
            If file.EndsWith(".exe.config") Then
                IO.File.WriteAllText(Path.Combine(installDir, Path.GetFileName(file)), IO.File.ReadAllText(file).Replace("<configuration>", settings))
            Else
                IO.File.Copy(file, Path.Combine(installDir, Path.GetFileName(file)))
            End If
        Next
        Return installDir
    End Function

    Private Shared Sub LayPatch(version As String, ParamArray files() As String)
        ' A header line, then one "version,date" line; this date is what appears in the update
        ' message as (2026/12/01).
        IO.File.WriteAllText(HomePath("site/ahorcalinkuppatch.txt"), "version,date" & vbCrLf & version & ",2026/12/01" & vbCrLf)
        Using zip = ZipFile.Open(HomePath("site/ahorcalinkuppatch.zip"), ZipArchiveMode.Create)
            ' Files come as name and content pairs; a trailing name without content is skipped,
            ' because the loop stops at Length - 2.
            For intIdx = 0 To files.Length - 2 Step 2
                Using writer As New StreamWriter(zip.CreateEntry(files(intIdx)).Open())
                    writer.Write(files(intIdx + 1))
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Ids of the processes running exePath (Mono names them all mono-sgen).</summary>
    Private Shared Function ProcessesOf(exePath As String) As Integer()
        ' Lists the numeric /proc folders and keeps those whose cmdline contains the path, so
        ' passing installDir matches every process started from that folder; an IOException counts
        ' as no match, for a process that ended between listing and reading.
        Return Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)).Where(Function(n) n.All(AddressOf Char.IsDigit)).Where(
            Function(n)
                Try
                    Return File.ReadAllText("/proc/" & n & "/cmdline").Contains(exePath)
                Catch ex As IOException
                    Return False
                End Try
            End Function).Select(AddressOf Integer.Parse).ToArray()
    End Function

    <Fact>
    Public Sub NewerPatchIsDownloadedAppliedAndObneBexRunsAgain()
        Dim installDir = Install()
        LayPatch("2.00.04", "obnebex.exe.config", IO.File.ReadAllText(installDir & "obnebex.exe.config").Replace("<appSettings>", "<!-- patched --><appSettings>"),
                 "readme.txt", "patch 2.00.04")
        Try
            Using site As New StubProcess("update_site.py", SitePort, HomePath("site"))
                ' The install's rewritten config is passed, so the program in the domain reads the
                ' install folder and the site URL.
                RunInDomain(AddressOf UpdateBody, installDir & "obnebex.exe.config")
                ' After the updated program ends, its relaunch shows up as a separate OS process,
                ' which may take up to 30 seconds.
                Assert.True(WaitUntil(Function() ProcessesOf(installDir & "obnebex.exe").Length > 0, 30), "obnebex.exe did not run again")
                Assert.Equal("patch 2.00.04", File.ReadAllText(installDir & "readme.txt"))
                Assert.Contains("<!-- patched -->", File.ReadAllText(installDir & "obnebex.exe.config"))
            End Using
        Finally
            ' Runs even when an assert fails, so no program started from the install folder
            ' outlives the test.
            For Each id In ProcessesOf(installDir)
                Process.GetProcessById(id).Kill()
            Next
        End Try
    End Sub

    Private Shared Sub UpdateBody()
        ClearOptions()
        StartProgram("obnebex.exe")
        AnswerMessage(DialogResult.No)
        Dim frmMain = WaitForm(Of Frm_Main)()
        OnUiLater(Sub() frmMain.MnuTool_CheckUpdatePatch.PerformClick())
        Assert.Equal("更新確認: [Ver.2.00.04(2026/12/01)]版の更新プログラムが見つかりました" & vbCrLf & "今すぐプログラムの更新を実行しますか?", AnswerMessage(DialogResult.Yes))
        ' Answering Yes must end the program's Main within 30 seconds and leave a PatchArchives
        ' folder in the install.
        Assert.True(ProgramEnded(30))
        Assert.True(Directory.Exists(HomePath("install/PatchArchives")))
    End Sub

    <Fact>
    Public Sub NoNewerPatchAndNoPatchTextAreAnswered()
        Dim installDir = Install()
        Using site As New StubProcess("update_site.py", SitePort, HomePath("site"))
            RunInDomain(AddressOf NotNewerBody, installDir & "obnebex.exe.config")
        End Using
    End Sub

    Private Shared Sub NotNewerBody()
        ClearOptions()
        StartProgram("obnebex.exe")
        AnswerMessage(DialogResult.No)
        Dim frmMain = WaitForm(Of Frm_Main)()
        OnUiLater(Sub() frmMain.MnuTool_CheckUpdatePatch.PerformClick())
        ' With an empty site, the first check shows an unexpected-error box that carries the 404
        ' and ends with Download_PacthTxtFile, followed by the box asserted below.
        Dim failure = AnswerMessage(DialogResult.OK)
        Assert.StartsWith("予期しないエラー(ObneBex): ", failure)
        Assert.Contains("404", failure)
        Assert.EndsWith("エラー箇所：Download_PacthTxtFile", failure)
        Assert.Equal("エラーメッセージ: 新しい更新プログラムは見つかりませんでした", AnswerMessage(DialogResult.OK))
        ' Version 2.00.03 equals the version the version window shows, so it is not newer and
        ' nothing is downloaded.
        LayPatch("2.00.03", "readme.txt", "same version")
        OnUiLater(Sub() frmMain.MnuTool_CheckUpdatePatch.PerformClick())
        Assert.Equal("エラーメッセージ: 新しい更新プログラムは見つかりませんでした", AnswerMessage(DialogResult.OK))
        Assert.False(Directory.Exists(HomePath("install/PatchArchives")))
    End Sub

    <Fact>
    Public Sub RalroVelWithoutPatchArchivesSaysSoAndEnds()
        ' Runs this test assembly as MessageProbe under mono against RalroVel.exe from a fresh
        ' install that has no PatchArchives, capturing each message it prints.
        Dim probe = Process.Start(New ProcessStartInfo("mono", String.Join(" ", GetType(UpdateTests).Assembly.Location, "RalroVel.exe", Install() & "RalroVel.exe.config")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.True(probe.WaitForExit(30000))
        ' Trim drops the line end that WriteLine added after the single message.
        Assert.Equal("エラーメッセージ: (更新パッチの)解凍先フォルダが見つかりませんでした", probe.StandardOutput.ReadToEnd().Trim())
    End Sub
End Class
