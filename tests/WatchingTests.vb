''' <summary>ORCA data watching: the hidden Frm_WatchingOrcaEvents asks for the patients updated since the start date.</summary>
Public Class WatchingTests

    ''' <summary>
    ''' The stub is started before the domain and killed only after the program in it has ended.
    ''' </summary>
    Private Shared Sub WithOrca(body As CrossAppDomainDelegate)
        Using orca As New StubProcess("orca_stub.py", OrcaPort)
            RunInDomain(body)
        End Using
    End Sub

    ''' <summary>The watching entries of the link log: "type|request|state|reply".</summary>
    Private Shared Function WatchingLogs() As String()
        ' The log is read on the UI thread, and each entry is joined with "|" so that a prefix
        ' such as "2|105|2|" can be asserted.
        Return OnUi(Function() Enumerable.Range(0, CInt(clsOrcaLinkLogs.Get_LinkLogDataCount())).Select(
            Function(i) String.Join("|", clsOrcaLinkLogs(i), clsOrcaLinkLogs.dtLog_ApiReqType(i),
                                    clsOrcaLinkLogs.dtLog_ApiMethodStatus(i), clsOrcaLinkLogs.dtLog_ApiResultData(i))).ToArray())
    End Function

    <Fact>
    Public Sub WatchingFetchesThePatientsUpdatedSinceTheStartDate()
        WithOrca(AddressOf FetchBody)
    End Sub

    Private Shared Sub FetchBody()
        ' Watching is on with a 3-second interval and start date 2024/04/01; the dialog refuses 2
        ' seconds.
        SaveOptions("opOrcaOptionLinkGetPatient", "1", "opOrcaOptionWatchingDataApiSec", "3", "opOrcaLinkStartDate", "2024/04/01")
        StartProgram("obnebex.exe")
        WaitForm(Of Frm_WatchingOrcaEvents)()
        ' Waits up to 15 seconds for a first entry whose state field is 2.
        Assert.True(WaitUntil(Function() WatchingLogs().Length > 0 AndAlso WatchingLogs()(0).Contains("|2|"), 15))
        Dim entry = WatchingLogs()(0)
        Assert.StartsWith("2|105|2|", entry)
        Assert.Contains("<Patient_ID type=""string"">00001</Patient_ID>", entry)
        Assert.Contains("<Patient_ID type=""string"">00002</Patient_ID>", entry)
        Assert.DoesNotContain("00003", entry)
    End Sub

    <Fact>
    Public Sub WatchingLogsNothingWhenOffAndAnErrorWhenRefused()
        WithOrca(AddressOf OffBody)
        WithOrca(AddressOf RefusedBody)
    End Sub

    Private Shared Sub OffBody()
        SaveOptions("opOrcaOptionLinkGetPatient", "0", "opOrcaOptionWatchingDataApiSec", "3")
        StartProgram("obnebex.exe")
        WaitForm(Of Frm_WatchingOrcaEvents)()
        ' Seven seconds spans more than two 3-second intervals, yet with watching off the log must
        ' stay empty.
        Threading.Thread.Sleep(7000)
        Assert.Empty(WatchingLogs())
    End Sub

    Private Shared Sub RefusedBody()
        ' A wrong password: the test waits until the first entry has left state 0, then expects
        ' state 9 and Api_Result 11 in the reply.
        SaveOptions("opOrcaOptionLinkGetPatient", "1", "opOrcaOptionWatchingDataApiSec", "3", "opOrcaAuthUserPasswd", "wrong")
        StartProgram("obnebex.exe")
        Assert.True(WaitUntil(Function() WatchingLogs().Length > 0 AndAlso Not WatchingLogs()(0).Contains("|0|"), 15))
        Assert.StartsWith("2|105|9|", WatchingLogs()(0))
        Assert.Contains("<Api_Result type=""string"">11</Api_Result>", WatchingLogs()(0))
    End Sub
End Class
