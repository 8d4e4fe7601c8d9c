Imports Microsoft.Win32

''' <summary>
''' The options as ObneBex keeps them in HKCU\Software\Obnebex (under $HOME/.mono/registry here),
''' written by the test inside the program's domain before the program starts.
''' </summary>
Public Module Options
    Public Const OrcaPort As Integer = 18000
    Public Const AhisPort As Integer = 18001

    Public Sub ClearOptions()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Obnebex", False)
    End Sub

    ''' <summary>Saves a working set of options; pairs of value name and value override it.</summary>
    Public Sub SaveOptions(ParamArray pairs() As String)
        Dim values As New Dictionary(Of String, String) From {
            {"opBellatraSvrHostUrl", "http://127.0.0.1:" & AhisPort & "/BELLATRA/"},
            {"opBellatraSvrLinkMode", "0"},
            {"opOrcaLinkStartDate", "2024/04/01"},
            {"opOrcaOperationType", "1"},
            {"opOrcaSvrAddress", "127.0.0.1"},
            {"opOrcaPortNo", CStr(OrcaPort)},
            {"opOrcaAuthUserName", "ormaster"},
            {"opOrcaAuthUserPasswd", "ormaster123"},
            {"opOrcaCloudSslAuthMode", "0"},
            {"opOrcaPaNoKeta", "5"},
            {"opOrcaOptionLinkGetPatient", "0"},
            {"opOrcaOptionWatchingDataApiSec", "10"},
            {"opOrcaOptionApiTimeoutSec", "10"},
            {"opOrcaOptionApiEventWatchingSec", "1"},
            {"opOrcaOptionApiEventNotCmdContinue", "0"}}
        For intIdx = 0 To pairs.Length - 2 Step 2
            values(pairs(intIdx)) = pairs(intIdx + 1)
        Next
        ClearOptions()
        Using key = Registry.CurrentUser.CreateSubKey("Software\Obnebex")
            For Each pair In values
                key.SetValue(pair.Key, pair.Value)
            Next
        End Using
    End Sub
End Module
