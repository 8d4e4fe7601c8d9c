Imports System.Text
Imports ObneBex.Tests.StubProcess

''' <summary>AHIS commands answered from ORCA: the port link, the command-file link and the link log.</summary>
Public Class LinkTests
    ''' <summary>
    ''' Command splits these pipe-separated key=value pairs. This GET asks for patient id 1, and the
    ''' POST below is an acceptance of class 01.
    ''' </summary>
    Private Const GetPatient1 = "apireqtype=1|apimethod=GET|apicmdurl=/api01rv2/patientgetv2|apicmdopt=?id=1|apixmlupfile=orca"
    Private Const AcceptPatient2 = "apireqtype=101|apimethod=POST|apicmdurl=/orca11/acceptmodv2|apicmdopt=?class=01|apixmlupfile=orca"
    Private Const AcceptData = "<data><acceptreq><Patient_ID>00002</Patient_ID><Department_Code>01</Department_Code><Physician_Code>10001</Physician_Code></acceptreq></data>"

    ''' <summary>
    ''' The AHIS stub folder is reset and Downloads emptied so that files from earlier runs cannot
    ''' satisfy the waits. Both stubs are disposed after the body, even when it fails.
    ''' </summary>
    Private Shared Sub WithStubs(body As CrossAppDomainDelegate)
        If Directory.Exists(HomePath("ahis")) Then Directory.Delete(HomePath("ahis"), True)
        For Each file In Directory.GetFiles(HomePath("Downloads"))
            IO.File.Delete(file)
        Next
        Using orca As New StubProcess("orca_stub.py", OrcaPort), ahis As New StubProcess("ahis_stub.py", AhisPort, HomePath("ahis"))
            RunInDomain(body)
        End Using
    End Sub

    Private Shared Function Command(taskId As String, pairs As String, ParamArray more() As String) As String()
        ' The task id always comes first. For example, Command("11", GetPatient1) gives
        ' "taskueqid=11", "apireqtype=1", and so on, followed by any extra pairs.
        Return {"taskueqid=" & taskId}.Concat(pairs.Split("|"c)).Concat(more).ToArray()
    End Function

    Private Shared Sub StartWithOptions(ParamArray pairs() As String)
        ' Options are saved before the program starts, so the new process reads them at startup.
        SaveOptions(pairs)
        StartProgram("obnebex.exe")
        WaitForm(Of Frm_Main)()
    End Sub

    <Fact>
    Public Sub PortLinkAnswersEachCommandFromOrca()
        WithStubs(AddressOf PortLinkBody)
    End Sub

    Private Shared Sub PortLinkBody()
        StartWithOptions()
        Assert.True(UdpBound())
        SendCommand(Command("11", GetPatient1))
        SendCommand(Command("12", AcceptPatient2, "apipostdata=" & AcceptData))
        ' The uploaded file is named after the task id, so task 11 produces AHORAPI11.xml.
        Dim patient = WaitUpload("orca/AHORAPI11.xml")
        Assert.Contains("<WholeName type=""string"">山田 太郎</WholeName>", patient)
        Assert.Contains("<Api_Result type=""string"">00</Api_Result>", patient)
        Dim accepted = WaitUpload("orca/AHORAPI12.xml")
        Assert.Contains("<Acceptance_Id type=""string"">00001</Acceptance_Id>", accepted)
        Assert.Contains("佐藤 花子", accepted)
    End Sub

    <Fact>
    Public Sub CommandFileIsRunLineByLine()
        WithStubs(AddressOf CommandFileBody)
    End Sub

    Private Shared Sub CommandFileBody()
        ' Link mode 1 makes the program read command files from Downloads instead of the port.
        StartWithOptions("opBellatraSvrLinkMode", "1")
        Dim commandFile = Path.Combine(HomePath("Downloads"), "ORLINK2REQ_EXPAPICMD_2.txt")
        ' The empty line between the two commands must be passed over. The file is written in
        ' shift_jis.
        IO.File.WriteAllLines(commandFile, {
            CommandLine(Command("21", GetPatient1)), "",
            CommandLine(Command("22", AcceptPatient2, "xmlpostdata=" & AcceptData, "opcmdtimmingsec=1"))}, Encoding.GetEncoding("shift_jis"))
        Assert.Contains("山田 太郎", WaitUpload("orca/AHORAPI21.xml"))
        Assert.Contains("<Acceptance_Id type=""string"">00001</Acceptance_Id>", WaitUpload("orca/AHORAPI22.xml"))
        ' The command file is deleted once it has been processed.
        Assert.True(WaitUntil(Function() Not File.Exists(commandFile)))
    End Sub

    Private Shared Function CommandLine(pairs As String()) As String
        ' Each pair is split at its first "=", so values such as "?id=1" keep their own "=". For
        ' example, "apireqtype=1" becomes "[#apireqtype#]=1".
        Return "{orcaapi}" & String.Concat(pairs.Select(Function(p) "[#" & p.Substring(0, p.IndexOf("="c)) & "#]=" & p.Substring(p.IndexOf("="c) + 1)))
    End Function

    <Fact>
    Public Sub LinkLogListsEachCallAndNewOnes()
        WithStubs(AddressOf LinkLogBody)
    End Sub

    Private Shared Sub LinkLogBody()
        StartWithOptions()
        Assert.True(UdpBound())
        SendCommand(Command("31", GetPatient1))
        WaitUpload("orca/AHORAPI31.xml")
        Dim frmMain = WaitForm(Of Frm_Main)()
        OnUi(Sub() frmMain.MnuTool_LogStatus.PerformClick())
        Dim frmLog = WaitForm(Of Frm_LinkLogStatus)()
        ' Each row is its first six columns plus the background color name, which marks success or
        ' a result message.
        Dim rows = Function() OnUi(Function() frmLog.Lstv_LogStatus.Items.Cast(Of ListViewItem).Select(
            Function(item) String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(6).Select(Function(s) s.Text)) & "|" & item.BackColor.Name).ToArray())
        Assert.Equal({"0001|APIイベント|処理済み|患者情報|00001| 処理終了|LightGray"}, rows())
        SendCommand(Command("32", "apireqtype=1|apimethod=GET|apicmdurl=/api01rv2/patientgetv2|apicmdopt=?id=99|apixmlupfile=orca"))
        WaitUpload("orca/AHORAPI32.xml")
        ' The second call adds a row, and the newer row is listed first.
        Assert.True(WaitUntil(Function() rows().Length = 2, 10))
        ' A patient id with no match leaves the patient-number column empty and turns the row
        ' LightYellow.
        Assert.Equal("0002|APIイベント|処理済み|患者情報|| 患者番号に該当する患者が存在しません|LightYellow", rows()(0))
    End Sub

    <Fact>
    Public Sub RefusedCallsAndEmptyCommandFilesAreReported()
        WithStubs(AddressOf FailureBody)
        ' Each body gets its own fresh stubs and folders.
        WithStubs(AddressOf OrcaNotRunningBody)
    End Sub

    Private Shared Sub OrcaNotRunningBody()
        ' Port 18009 is expected to have no ORCA answering, so the upload must carry result 11.
        StartWithOptions("opOrcaPortNo", "18009")
        Assert.True(UdpBound())
        SendCommand(Command("42", GetPatient1))
        Assert.Contains("<Api_Result type=""string"">11</Api_Result>", WaitUpload("orca/AHORAPI42.xml"))
    End Sub

    Private Shared Sub FailureBody()
        ' A wrong password makes ORCA refuse the call. The program still uploads a patient record,
        ' which holds code 11 and a connection-error message.
        StartWithOptions("opBellatraSvrLinkMode", "1", "opOrcaAuthUserPasswd", "wrong")
        Dim emptyFile = Path.Combine(HomePath("Downloads"), "ORLINK2REQ_EXPAPICMD_0.txt")
        IO.File.WriteAllText(emptyFile, "")
        IO.File.WriteAllLines(Path.Combine(HomePath("Downloads"), "ORLINK2REQ_EXPAPICMD_1.txt"), {CommandLine(Command("41", GetPatient1))})
        Dim refused = WaitUpload("orca/AHORAPI41.xml")
        Assert.Contains("<patientinfores type=""record"">", refused)
        Assert.Contains("<Api_Result type=""string"">11</Api_Result>", refused)
        Assert.Contains("ORCAサーバー接続エラー", refused)
        ' An empty command file is reported by creating a file of the same name with the .err
        ' extension.
        Assert.True(WaitUntil(Function() File.Exists(Path.ChangeExtension(emptyFile, ".err"))))
    End Sub
End Class
