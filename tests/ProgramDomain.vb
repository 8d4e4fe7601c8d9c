Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs a program the way `mono program.exe` starts it (its own Main, on an STA thread), in an
''' application domain of its own, and runs the test body inside that domain beside it, so that the
''' body can read the program's windows and module state. Each domain starts from fresh statics.
''' </summary>
Public Module ProgramDomain
    Private programThread As Thread

    ''' <summary>Runs body in a new domain and ends whatever program it started there.</summary>
    Public Sub RunInDomain(body As CrossAppDomainDelegate, Optional configFile As String = Nothing)
        Dim baseDir = Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location)
        Dim setup As New AppDomainSetup With {
            .ApplicationBase = baseDir,
            .ConfigurationFile = If(configFile, Path.Combine(baseDir, "obnebex.exe.config"))}
        Dim domain = AppDomain.CreateDomain("program", Nothing, setup)
        Try
            domain.SetData("body", body)
            domain.DoCallBack(AddressOf RunBody)
            Dim failure = CStr(domain.GetData("failure"))
            If failure IsNot Nothing Then Throw New Xunit.Sdk.XunitException(failure)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Sub RunBody()
        Dim failure As String = Nothing
        Try
            CType(AppDomain.CurrentDomain.GetData("body"), CrossAppDomainDelegate)()
        Catch ex As Exception
            failure = ex.ToString()
        End Try
        Dim leftOpen = EndProgram()
        If failure IsNot Nothing OrElse leftOpen <> "" Then
            AppDomain.CurrentDomain.SetData("failure", failure & leftOpen)
        End If
    End Sub

    ''' <summary>Starts the program's Main on its own UI thread.</summary>
    Public Sub StartProgram(exeName As String)
        Dim exePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exeName)
        programThread = New Thread(Sub() AppDomain.CurrentDomain.ExecuteAssembly(exePath))
        programThread.SetApartmentState(ApartmentState.STA)
        programThread.IsBackground = True
        programThread.Start()
    End Sub

    ''' <summary>True once the program's Main has returned.</summary>
    Public Function ProgramEnded(Optional timeoutSec As Integer = 20) As Boolean
        Return programThread.Join(timeoutSec * 1000)
    End Function

    ''' <summary>Ends the program as its exit menu does; returns the message boxes still open then.</summary>
    Private Function EndProgram() As String
        Dim leftOpen = ""
        If programThread Is Nothing OrElse Not programThread.IsAlive Then Return leftOpen
        Thread.Sleep(300)
        Try
            OnUi(Sub() Application.Exit())
        Catch ex As Exception
        End Try
        Dim limit = Now.AddSeconds(20)
        While Not programThread.Join(200) AndAlso Now < limit
            If OpenForms().Any(Function(f) f.GetType().Name = "MessageBoxForm") Then
                leftOpen &= vbLf & "left open: " & AnswerMessage(DialogResult.OK, 1)
            End If
        End While
        Return leftOpen
    End Function

    Private Function OpenForms() As Form()
        For intTry = 1 To 10
            Try
                Return Application.OpenForms.Cast(Of Form).ToArray()
            Catch ex As InvalidOperationException
                Thread.Sleep(50)
            End Try
        Next
        Return New Form() {}
    End Function

    ''' <summary>Waits for an open form that fits, e.g. WaitForm(Function(f) TypeOf f Is Frm_Main).</summary>
    Public Function WaitForm(fits As Func(Of Form, Boolean), Optional timeoutSec As Integer = 20) As Form
        Dim limit = Now.AddSeconds(timeoutSec)
        Do
            Dim found = OpenForms().FirstOrDefault(Function(f) f.IsHandleCreated AndAlso fits(f))
            If found IsNot Nothing Then Return found
            If Now > limit Then Throw New TimeoutException("no such window; open: " &
                String.Join(", ", OpenForms().Select(Function(f) f.Text)))
            Thread.Sleep(100)
        Loop
    End Function

    Public Function WaitForm(Of T As Form)(Optional timeoutSec As Integer = 20) As T
        Return DirectCast(WaitForm(Function(f) TypeOf f Is T, timeoutSec), T)
    End Function

    ''' <summary>Waits for a message box and returns "caption: text".</summary>
    Public Function WaitMessage(Optional timeoutSec As Integer = 20) As String
        Dim box = WaitForm(Function(f) f.GetType().Name = "MessageBoxForm", timeoutSec)
        Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
        Return box.Text & ": " & CStr(text)
    End Function

    ''' <summary>Answers the open message box, e.g. Answer(DialogResult.Yes).</summary>
    Public Sub Answer(result As DialogResult)
        Dim box = WaitForm(Function(f) f.GetType().Name = "MessageBoxForm")
        box.Invoke(Sub() box.DialogResult = result)
        Dim limit = Now.AddSeconds(10)
        While OpenForms().Contains(box) AndAlso Now < limit
            Thread.Sleep(50)
        End While
        Thread.Sleep(500)   ' the code after the box runs on before the next step
    End Sub

    ''' <summary>Answers the message box that is open now and returns "caption: text".</summary>
    Public Function AnswerMessage(result As DialogResult, Optional timeoutSec As Integer = 20) As String
        Dim message = WaitMessage(timeoutSec)
        Answer(result)
        Return message
    End Function

    ''' <summary>Runs action on the program's UI thread.</summary>
    Public Sub OnUi(action As Action)
        WaitForm(Function(f) True).Invoke(action)
    End Sub

    ''' <summary>Starts action on the UI thread without waiting, for clicks that open a modal box.</summary>
    Public Sub OnUiLater(action As Action)
        WaitForm(Function(f) True).BeginInvoke(action)
    End Sub

    Public Function OnUi(Of T)(fn As Func(Of T)) As T
        Dim result As T
        OnUi(Sub() result = fn())
        Return result
    End Function

    ''' <summary>Clicks a control as the mouse does (CheckBox has no PerformClick).</summary>
    Public Sub ClickControl(control As Control)
        control.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>Polls until check is true or the time is up; returns the last check.</summary>
    Public Function WaitUntil(check As Func(Of Boolean), Optional timeoutSec As Integer = 20) As Boolean
        Dim limit = Now.AddSeconds(timeoutSec)
        While Not check()
            If Now > limit Then Return False
            Thread.Sleep(100)
        End While
        Return True
    End Function
End Module

''' <summary>
''' Run as `mono ObneBex.Tests.exe PROGRAM.exe CONFIG`: runs the program as RunInDomain does, prints
''' each message box it shows ("caption: text") and answers it OK, until the program ends. For a
''' program that ends itself with End, which would end the test run as well.
''' </summary>
Public Module MessageProbe
    Public Sub Main(args As String())
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = args(1)}
        Dim domain = AppDomain.CreateDomain("probe", Nothing, setup)
        domain.SetData("program", args(0))
        domain.DoCallBack(AddressOf PrintMessages)
    End Sub

    Private Sub PrintMessages()
        StartProgram(CStr(AppDomain.CurrentDomain.GetData("program")))
        While Not ProgramEnded(1)
            Try
                Dim message = WaitMessage(1)
                Console.WriteLine(message)
                Console.Out.Flush()
                Answer(DialogResult.OK)
            Catch ex As TimeoutException
            End Try
        End While
    End Sub
End Module
