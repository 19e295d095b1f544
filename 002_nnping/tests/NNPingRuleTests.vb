Imports System.Reflection
Imports Xunit

''' <summary>The rules NNPing's jobs rest on.</summary>
Public Class NNPingRuleTests
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so each test gets its own form.
    ''' </summary>
    ReadOnly form As New NNPingFrm

    Private Function Field(ByVal name As String) As Object
        Return GetType(NNPingFrm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    <Fact>
    Public Sub ArgExtractSplitsKeepsQuotesAndClearsTheRest()
        ' Trace: outer spaces are dropped and the quoted "b c" stays one piece with its quotes,
        ' giving argn 3. arg(4) is empty.
        form.ArgExtract("  a ""b c"" d  ", " ")
        Assert.Equal(3, Field("argn"))
        Assert.Equal({"a", """b c""", "d", ""}, CType(Field("arg"), String()).Skip(1).Take(4))
        form.ArgExtract("x ""y z", " ")
        Assert.Equal({"x", """y z", ""}, CType(Field("arg"), String()).Skip(1).Take(3))
        ' Only the separator splits, so the space after ";" stays at the front of the second
        ' piece.
        form.ArgExtract("10.0.0.1; 10.0.0.2", ";")
        Assert.Equal({"10.0.0.1", " 10.0.0.2"}, CType(Field("arg"), String()).Skip(1).Take(2))
        ' 25 pieces fit, and the last lands in arg(25).
        form.ArgExtract(String.Join(" ", Enumerable.Range(1, 25)), " ")
        Assert.Equal(25, Field("argn"))
        Assert.Equal("25", CType(Field("arg"), String())(25))
        ' Unlike LicenseMgrForm's ArgExtract, which gives one empty piece for "", this version
        ' gives argn 0.
        form.ArgExtract("", " ")
        Assert.Equal(0, Field("argn"))
        Assert.True(CType(Field("arg"), String()).All(Function(a) a = "" OrElse a Is Nothing))
    End Sub

    <Fact>
    Public Sub LocalArgExtractFillsTheCallersArray()
        Dim arg(32) As String
        Dim argn As Integer
        form.LocalArgExtract("ping 1 ""a b"" c", " ", arg, argn)
        Assert.Equal(4, argn)
        Assert.Equal({"ping", "1", """a b""", "c", ""}, arg.Skip(1).Take(5))
        ' Input made only of separators gives argn 1 and leaves every slot empty, clearing the
        ' four pieces of the previous call.
        form.LocalArgExtract("   ", " ", arg, argn)
        Assert.Equal(1, argn)
        Assert.True(arg.Skip(1).All(Function(a) a = ""))
    End Sub

    <Fact>
    Public Sub QuoteStripRemovesSurroundingQuotes()
        Assert.Equal("up.wav", form.QuoteStrip("""up.wav"""))
        ' Text after the closing quote is dropped, and a missing closing quote still yields the
        ' inner text.
        Assert.Equal("my up.wav", form.QuoteStrip("""my up.wav"" rest"))
        Assert.Equal("up.wav", form.QuoteStrip("""up.wav"))
        Assert.Equal("up.wav", form.QuoteStrip("up.wav"))
    End Sub

    <Fact>
    Public Sub LookupStateNamesEachStatus()
        ' Each text starts with a space so it can follow "Node x is", as in the log lines of N3.
        ' Codes without their own text fall back to "Error" and the number.
        Assert.Equal(" up", form.LookupState(0))
        Assert.Equal(" down. Request Timed Out", form.LookupState(11010))
        Assert.Equal(" down. Name Resolution Failed", form.LookupState(999))
        Assert.Equal(" down. Error 12345", form.LookupState(12345))
    End Sub

    ''' <summary>
    ''' A node that is down from the start sends one state line and plays no sound. Even after four
    ''' failures the message count stays at 2, and only the later rise to up sends the 3 and 1 steps
    ''' and plays the up sound.
    ''' </summary>
    <Fact>
    Public Sub NodeDownFromTheStartReportsOnceSilentlyThenStepsUp()
        Using ns As New Namespaced("nnping7"), run As New NNPingRun("127.0.0.1 200 2 up.wav 3 down.wav", netns:="nnping7")
            ' Mono's Windows Forms needs the loopback to start; it goes down before the first ping.
            run.Hwnd()
            ns.SetLo("down")
            run.WaitFor(Function() NNPingRun.Copy(run.Received).Count = 2, "the first state")
            Assert.Equal("N 1 127.0.0.1 ! 34 ! 0", NNPingRun.Copy(run.Received)(1))
            run.WaitFor(Function() run.Shown("row:").Exists(Function(r) r.Contains("....")), "four failures")
            Assert.Equal(2, NNPingRun.Copy(run.Received).Count)
            Assert.Empty(NNPingRun.Copy(run.Errors).FindAll(Function(l) l.StartsWith("sndPlaySound")))
            Assert.True(run.Shown("log:").Exists(Function(l) l.EndsWith("initial state is down. Request Timed Out.")))
            ns.SetLo("up")
            run.WaitFor(Function() NNPingRun.Copy(run.Received).Count = 4, "up")
            Assert.Equal({"N 1 127.0.0.1 127.0.0.1 3 ! 0", "N 1 127.0.0.1 127.0.0.1 1 ! 0"}, NNPingRun.Copy(run.Received).GetRange(2, 2))
            run.WaitFor(Function() NNPingRun.Copy(run.Errors).Exists(Function(l) l.EndsWith("up.wav 19")), "the up sound")
        End Using
    End Sub
End Class
