Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' Runs the program in a child process, from a copy of the test output so that the program finds its
''' own INI and LOG beside it (Application.StartupPath). The child is this assembly: its Main runs the
''' Shared Sub named in MT0554_TEST, which queues the steps of a test and starts the program.
''' </summary>
Public Module ProgramRun

    Public Class Ran
        Public Dir As String
        Public Said As New List(Of String)
        Public ExitCode As Integer

        Public Function Log() As String
            Dim strFile = Path.Combine(Dir, "LOG", "MT0554.log")
            Return If(File.Exists(strFile), File.ReadAllText(strFile), "")
        End Function

        Public Function Ini() As String
            Return File.ReadAllText(Path.Combine(Dir, "INI", "初期設定.xml"), Encoding.GetEncoding("Shift_JIS"))
        End Function

        ''' <summary>What the child said under a key, in order.</summary>
        Public Function Values(strKey As String) As List(Of String)
            Return Said.Where(Function(s) s.StartsWith(strKey & "=")).Select(Function(s) s.Substring(strKey.Length + 1)).ToList()
        End Function
    End Class

    ''' <summary>Parent side: runs the child step strStep with the command-line words strArgs.</summary>
    Public Function Run(strStep As String, Optional strArgs As String = "", Optional prepare As Action(Of String) = Nothing) As Ran
        ' One run at a time (the tests run one by one): each starts from a fresh copy.
        Dim r As New Ran With {.Dir = Path.Combine(Path.GetTempPath(), "mt0554-run")}
        If Directory.Exists(r.Dir) Then Directory.Delete(r.Dir, True)
        Dim strBase = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(r.Dir, "INI"))
        For Each strFile In Directory.GetFiles(strBase).Concat(Directory.GetFiles(Path.Combine(strBase, "INI")))
            File.Copy(strFile, Path.Combine(r.Dir, strFile.Substring(strBase.Length).TrimStart("/"c)))
        Next
        If prepare IsNot Nothing Then prepare(r.Dir)
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(r.Dir, "MT0554.Tests.exe") & """ " & strArgs) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = r.Dir}
        psi.EnvironmentVariables("MT0554_TEST") = strStep
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim output = p.StandardOutput.ReadToEndAsync()
            Dim errors = p.StandardError.ReadToEndAsync()
            If Not p.WaitForExit(120000) Then
                p.Kill()
                Throw New TimeoutException(strStep & " did not end: " & output.Result)
            End If
            r.ExitCode = p.ExitCode
            r.Said.AddRange(output.Result.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.TrimEnd(vbCr(0))))
            If errors.Result <> "" Then r.Said.Add("ERR=" & errors.Result)
        End Using
        Return r
    End Function

    ''' <summary>Child side.</summary>
    Public Sub Main()
        AddHandler Application.ThreadException, Sub(s, e)
                                                    Say("EXC", e.Exception.ToString())
                                                    Environment.Exit(3)
                                                End Sub
        Dim strStep() = Environment.GetEnvironmentVariable("MT0554_TEST").Split("."c)
        GetType(ProgramRun).Assembly.GetType("MT0554.Tests." & strStep(0)).GetMethod(strStep(1)).Invoke(Nothing, Nothing)
    End Sub

    Public Sub Say(strKey As String, value As Object)
        Console.WriteLine(strKey & "=" & CStr(value))
        Console.Out.Flush()
    End Sub

    Public Class StepOf
        Public Ready As Func(Of Form, Boolean)
        Public Act As Action(Of Form)
    End Class

    ''' <summary>A step that acts on the topmost form once it is a T (and has the title, if given).</summary>
    Public Function Op(Of T As Form)(act As Action(Of T), Optional strTitle As String = Nothing) As StepOf
        Return New StepOf With {.Ready = Function(f) TypeOf f Is T AndAlso (strTitle Is Nothing OrElse f.Text = strTitle),
                                .Act = Sub(f) act(CType(f, T))}
    End Function

    ''' <summary>A step on the range screen.</summary>
    Public Function OnRange(act As Action(Of Frmプリント範囲.Frmプリント範囲)) As StepOf
        Return Op(act)
    End Function

    Private ReadOnly mSteps As New Queue(Of StepOf)
    Private ReadOnly mAnswers As New Queue(Of DialogResult)

    ''' <summary>
    ''' Queues the steps, taken one at a time as their form comes on top. A message box is said as MSG
    ''' and answered with the next of answers, or OK.
    ''' </summary>
    Public Sub Drive(answers() As DialogResult, ParamArray steps() As StepOf)
        For Each a In answers
            mAnswers.Enqueue(a)
        Next
        For Each s In steps
            mSteps.Enqueue(s)
        Next
        StartTimer()
    End Sub

    Private Sub StartTimer()
        Dim tmr As New Timer With {.Interval = 150}
        AddHandler tmr.Tick, AddressOf Tick
        tmr.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        Dim top = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
        If top Is Nothing Then Return
        If top.GetType().Name = "MessageBoxForm" Then
            If top.DialogResult <> DialogResult.None Then Return
            Say("MSG", top.GetType().GetProperty("UIAMessage", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(top))
            top.DialogResult = If(mAnswers.Count > 0, mAnswers.Dequeue(), DialogResult.OK)
        ElseIf mSteps.Count > 0 AndAlso mSteps.Peek().Ready(top) Then
            ' Mono does not fire a timer again while its Tick runs: a fresh one serves what this step opens.
            CType(sender, Timer).Stop()
            StartTimer()
            mSteps.Dequeue().Act(top)
        End If
    End Sub

    ''' <summary>Presses key n (13 to 24: with Shift) on the form's key panel.</summary>
    Public Sub Key(f As Form, n As Integer)
        CType(f.Controls("CntFP"), cntFkeyPanel86.cntFkeyPanel86).cntFkey_Down_Chk(n)
    End Sub

End Module
