Imports Xunit

''' <summary>NNPing's jobs, each run as a user runs it.</summary>
Public Class NNPingJobTests
    ''' <summary>
    ''' The fields follow the usage line asserted in N1: ip address, timeout, up retries, up sound,
    ''' down retries and down sound.
    ''' </summary>
    Const Node As String = "127.0.0.1 500 2 up.wav 3 down.wav"

    ''' <summary>
    ''' This is a substring match against any line, not a whole-line match.
    ''' </summary>
    Private Shared Function Has(ByVal lines As List(Of String), ByVal text As String) As Boolean
        Return lines.Exists(Function(l) l.Contains(text))
    End Function

    <Fact>
    Public Sub N1_BareStartLogsVersionUsageAndMaxPing()
        Using run As New NNPingRun("", hosted:=False)
            ' MaxPing=10 is expected as the last start-up log line, so waiting for it means the
            ' whole start-up log is present before it is read.
            run.WaitFor(Function() Has(run.Shown("log:"), "MaxPing=10"), "MaxPing=10")
            Dim log As List(Of String) = run.Shown("log:")
            Assert.StartsWith("Network Notepad Ping version 1.0.0.0", log(0))
            Assert.StartsWith(Chr(169), log(1))
            Assert.Contains("nnping <ip address> <timeout> <up retries> <up sound> <down retries> <down sound> <on|off|auto> <logging level>", log)
            Assert.Equal("MaxPing=10", log(log.Count - 1))
        End Using
    End Sub

    <Fact>
    Public Sub N2_HostStartPingsTheNodeAndReportsItUp()
        Using run As New NNPingRun(Node)
            Dim hwnd As String = run.Hwnd()
            ' The third column gains one "!" per reply. Waiting for three and then four shows that
            ' pinging goes on after the first report.
            run.WaitFor(Function() run.Shown("row:").Exists(Function(r) r.StartsWith("127.0.0.1|127.0.0.1|!!!|")), "three replies")
            run.WaitFor(Function() run.Shown("row:").Exists(Function(r) r.StartsWith("127.0.0.1|127.0.0.1|!!!!|")), "a fourth reply")
            Assert.Matches("^127\.0\.0\.1\|127\.0\.0\.1\|!+\|\d+ms$", run.Shown("row:")(0))
            ' Exactly two messages reach the host: the alive message carrying the window handle,
            ' then one state line. Later replies send nothing while the state stays up.
            Assert.Equal({"nnping alive hwnd " & hwnd, "N 1 127.0.0.1 127.0.0.1 1 ! 0"}, NNPingRun.Copy(run.Received))
            Assert.True(Has(run.Shown("log:"), "Started pinging node 127.0.0.1."))
            Assert.True(Has(run.Shown("log:"), "Node 127.0.0.1 initial state is up."))
            run.Send("terminate")
            Assert.True(run.Host.WaitForExit(15000), "terminate ends NNPing and with it the host")
        End Using
    End Sub

    ''' <summary>
    ''' The range of two to four replies in 2.5 seconds allows for timing slack while still ruling
    ''' out an interval other than about one second.
    ''' </summary>
    <Fact>
    Public Sub N2_LoggingLevelOnTheCommandLineLeavesTheOneSecondInterval()
        Using run As New NNPingRun(Node & " auto 5")
            run.WaitFor(Function() run.Shown("row:").Exists(Function(r) r.StartsWith("127.0.0.1|127.0.0.1|!|")), "the first reply")
            Threading.Thread.Sleep(2500)
            Assert.Matches("^127\.0\.0\.1\|127\.0\.0\.1\|!{2,4}\|", run.Shown("row:")(0))
        End Using
    End Sub

    <Fact>
    Public Sub N3_NodeThatStopsAnsweringStepsDownAndComesBackUp()
        ' The namespace gives the node its own loopback, so taking it down does not touch the
        ' host's network.
        Using ns As New Namespaced("nnping3"), run As New NNPingRun("127.0.0.1 200 2 up.wav 3 down.wav", netns:="nnping3")
            run.WaitFor(Function() Has(NNPingRun.Copy(run.Received), "N 1 127.0.0.1 127.0.0.1 1 ! 0"), "up")
            ns.SetLo("down")
            run.WaitFor(Function() Has(NNPingRun.Copy(run.Received), " 34 "), "down")
            ' After the alive message and the first up state, three state lines follow: two
            ' stepping lines with 4, then the line with 34.
            Assert.Equal({"N 1 127.0.0.1 ! 4 ! 0", "N 1 127.0.0.1 ! 4 ! 0", "N 1 127.0.0.1 ! 34 ! 0"}, NNPingRun.Copy(run.Received).GetRange(2, 3))
            run.WaitFor(Function() Has(NNPingRun.Copy(run.Errors), "down.wav 19"), "the down sound")
            run.WaitFor(Function() Has(run.Shown("log:"), "Node 127.0.0.1 is down. Request Timed Out"), "the log line")
            run.WaitFor(Function() Has(run.Shown("icons:"), "ff00a000 ffe6c800 ffc80000"), "green, yellow, red")
            ns.SetLo("up")
            ' Seven messages means two more arrived after going down: the up steps with 3 and then
            ' 1.
            run.WaitFor(Function() NNPingRun.Copy(run.Received).Count = 7, "back up")
            Assert.Equal({"N 1 127.0.0.1 127.0.0.1 3 ! 0", "N 1 127.0.0.1 127.0.0.1 1 ! 0"}, NNPingRun.Copy(run.Received).GetRange(5, 2))
            run.WaitFor(Function() Has(NNPingRun.Copy(run.Errors), "up.wav 19"), "the up sound")
            run.WaitFor(Function() Has(run.Shown("log:"), "Node 127.0.0.1 is up."), "the log line")
            ' A reply from 127.0.0.1 can land before or after the same tick reads the table, so the
            ' one-tick yellow on the way up may be skipped; the icon only has to turn green again.
            run.WaitFor(Function() run.Shown("icons:")(0).EndsWith("ffc80000 ff00a000") OrElse run.Shown("icons:")(0).EndsWith("ffc80000 ffe6c800 ff00a000"), "green again")
        End Using
    End Sub

    <Fact>
    Public Sub N4_HostCommandsAddAndRemoveNodes()
        Using run As New NNPingRun(Node)
            Dim hwnd As String = run.Hwnd()
            ' A semicolon lists several nodes in one command, each taking the settings that
            ' follow.
            run.Send("ping " & hwnd & " 127.0.0.2;127.0.0.3 500 2 up.wav 3 down.wav")
            run.WaitFor(Function() run.Shown("row:").Count = 3, "three rows")
            run.Send("ping " & hwnd & " 127.0.0.3 500 2 up.wav 3 down.wav on")
            run.Send("ping " & hwnd & " 127.0.0.4 500 2 up.wav 3 down.wav off")
            run.Send("ping " & hwnd & " 127.0.0.2 500 2 up.wav 3 down.wav auto")
            run.WaitFor(Function() Has(NNPingRun.Copy(run.Received), "Delete 127.0.0.2 0"), "the removal")
            run.WaitFor(Function() run.Shown("row:").Count = 2, "two rows")
            Dim rows As List(Of String) = run.Shown("row:")
            Assert.StartsWith("127.0.0.1|", rows(0))
            Assert.StartsWith("127.0.0.3|", rows(1))
            run.Send("ping " & hwnd & " 127.0.0.1;127.0.0.3 500 2 up.wav 3 down.wav off")
            ' Removing both remaining nodes leaves none, and the host is expected to exit.
            Assert.True(run.Host.WaitForExit(15000), "removing the last node closes NNPing")
            Dim received As List(Of String) = NNPingRun.Copy(run.Received)
            Assert.Equal({"Delete 127.0.0.1 0", "Delete 127.0.0.3 0", "terminating"}, received.GetRange(received.Count - 3, 3))
        End Using
    End Sub

    <Fact>
    Public Sub N5_NodesPastMaxPingAreRefused()
        ' MaxPing is read from this setting. The Finally removes it so later tests get the default
        ' of 10 seen in N1.
        SaveSetting("netpadpro", "User Preferences", "MaxPing", "1")
        Try
            Using run As New NNPingRun(Node)
                run.Send("ping " & run.Hwnd() & " 127.0.0.2 500 2 up.wav 3 down.wav")
                run.WaitFor(Function() Has(run.Shown("log:"), "Sorry, NNPing is limited to pinging 1 nodes."), "the refusal")
                Assert.Equal(1, run.Shown("row:").Count)
            End Using
        Finally
            DeleteSetting("netpadpro", "User Preferences", "MaxPing")
        End Try
    End Sub

    <Fact>
    Public Sub N6_DebugWindowListsMessagesClearsAndCopies()
        Using run As New NNPingRun(Node)
            ' The window handle is awaited first, so the debugform command is sent only after
            ' NNPing has announced itself.
            run.Hwnd()
            run.Send("debugform")
            run.WaitFor(Function() Has(run.Shown("debug:"), "WMrx: debugform"), "the debug window")
            Assert.True(Has(run.Shown("debug:"), "WMtx: (" & run.Hwnd() & "):nnping alive hwnd "))
            run.Press("copydebug")
            run.WaitFor(Function() Has(run.Shown("clip:"), "WMrx: debugform<CRLF>"), "the debug lines copied")
            run.Press("copylog")
            run.WaitFor(Function() Has(run.Shown("clip:"), "MaxPing=10<CRLF>"), "the log lines copied")
            ' Ctrl+C with nothing selected copies nothing, in either list, and does not throw.
            run.Press("copynothing")
            ' List.Contains compares whole elements, so this waits for an empty clipboard entry,
            ' not for a substring.
            run.WaitFor(Function() run.Shown("clip:").Contains(""), "the empty copies")
            run.Press("clear")
            run.WaitFor(Function() Not Has(run.Shown("debug:"), "WMrx"), "the debug window cleared")
        End Using
    End Sub
End Class

''' <summary>A network namespace of the test's own whose loopback the test takes down and up.</summary>
Public Class Namespaced
    Implements IDisposable
    ReadOnly name As String

    ''' <summary>
    ''' The constructor needs the ip command and the right to create namespaces. The loopback is
    ''' brought up at once because a new namespace's loopback starts down.
    ''' </summary>
    Public Sub New(ByVal name As String)
        Me.name = name
        Run("netns add " & name)
        SetLo("up")
    End Sub

    Public Sub SetLo(ByVal state As String)
        ' The ip command runs inside the namespace, so only its loopback changes state.
        Run("netns exec " & name & " ip link set lo " & state)
    End Sub

    Private Shared Sub Run(ByVal args As String)
        ' Each ip command is awaited, so the link has changed before the test's next wait begins.
        Process.Start("ip", args).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting the namespace on Dispose keeps the name free for the next run.
        Run("netns del " & name)
    End Sub
End Class
