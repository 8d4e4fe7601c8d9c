Imports System.Net.Sockets
Imports System.Text

''' <summary>The stand-ins of stubs/, started by a test as the README starts them.</summary>
Public Class StubProcess
    Implements IDisposable
    Private ReadOnly stub As Process

    Public Sub New(script As String, port As Integer, ParamArray args() As String)
        stub = Process.Start(New ProcessStartInfo("python3", String.Join(" ", {Path.Combine(RepoPath("stubs"), script), CStr(port)}.Concat(args))) With {.UseShellExecute = False})
        Assert.True(WaitUntil(Function() PortOpen(port)), script & " did not start")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        stub.Kill()
        stub.WaitForExit()
    End Sub

    Public Shared Function RepoPath(name As String) As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(StubProcess).Assembly.Location), "..", "..", "..", "..", name))
    End Function

    Private Shared Function PortOpen(port As Integer) As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>True once ObneBex listens for AHIS commands on UDP port 12021, on this machine only.</summary>
    Public Shared Function UdpBound() As Boolean
        Return WaitUntil(Function() Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().GetActiveUdpListeners().Any(Function(ep) ep.Port = 12021 AndAlso Net.IPAddress.IsLoopback(ep.Address)))
    End Function

    ''' <summary>Sends one command to ObneBex the way AHIS does (stubs/ahis_send.py).</summary>
    Public Shared Sub SendCommand(ParamArray pairs() As String)
        Using sender = Process.Start(New ProcessStartInfo("python3", String.Join(" ", {Path.Combine(RepoPath("stubs"), "ahis_send.py")}.Concat(pairs.Select(Function(p) """" & p & """")))) With {.UseShellExecute = False})
            sender.WaitForExit()
        End Using
    End Sub

    Public Shared ReadOnly Property HomePath(name As String) As String
        Get
            Return Path.Combine(Environment.GetEnvironmentVariable("HOME"), name)
        End Get
    End Property

    ''' <summary>The text of a file the AHIS stand-in keeps, as ObneBex wrote it (Shift_JIS).</summary>
    Public Shared Function WaitUpload(name As String) As String
        Dim file = Path.Combine(HomePath("ahis"), name)
        Assert.True(WaitUntil(Function() IO.File.Exists(file)), "no upload " & name)
        Return Encoding.GetEncoding("shift_jis").GetString(IO.File.ReadAllBytes(file))
    End Function
End Class
