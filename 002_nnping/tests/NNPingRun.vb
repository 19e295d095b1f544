Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs NNPing as a user does, through the Network Notepad stand-in (or bare), with the probe
''' in nnping.exe's place so that the test can read what its windows show.
''' </summary>
Public Class NNPingRun
    Implements IDisposable
    ''' <summary>
    ''' Base directory of the test assembly: the program paths, the empty up.wav and down.wav files
    ''' and the start of the stubs search are all taken from here.
    ''' </summary>
    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Host As Process
    ''' <summary>
    ''' Receives the host's standard output lines from event handlers on another thread, so it is
    ''' only touched through Add and Copy under a lock; Errors does the same for standard error.
    ''' </summary>
    Public ReadOnly Received As New List(Of String)
    Public ReadOnly Errors As New List(Of String)
    ''' <summary>
    ''' GetTempFileName creates the file, but the constructor deletes it, so Shown finds no file
    ''' until the probe's first write.
    ''' </summary>
    ReadOnly probeFile As String = Path.GetTempFileName()

    ''' <summary>
    ''' Starts the program at once: NetworkNotepad.exe when hosted, otherwise Probe.exe directly; a
    ''' non-empty netns runs it through "ip netns exec".
    ''' </summary>
    Public Sub New(ByVal args As String, Optional ByVal hosted As Boolean = True, Optional ByVal netns As String = "")
        Dim program As String = Path.Combine(Folder, If(hosted, "NetworkNotepad.exe", "Probe.exe")) & " " & args
        Dim info As New ProcessStartInfo("mono", program)
        If netns <> "" Then info = New ProcessStartInfo("ip", "netns exec " & netns & " mono " & program)
        Dim stubs As String = Folder
        Do Until Directory.Exists(Path.Combine(stubs, "stubs"))
            ' The trailing slash is trimmed because GetDirectoryName of "/a/b/" is "/a/b", which
            ' would not climb a level.
            stubs = Path.GetDirectoryName(stubs.TrimEnd("/"c))
        Loop
        File.Delete(probeFile)
        File.WriteAllText(Path.Combine(Folder, "up.wav"), "")
        File.WriteAllText(Path.Combine(Folder, "down.wav"), "")
        ' Shell execution must be off for stream redirection and EnvironmentVariables to take
        ' effect.
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("NNPING_EXE") = Path.Combine(Folder, "Probe.exe")
        info.EnvironmentVariables("NNPING_PROBE") = probeFile
        info.EnvironmentVariables("LD_LIBRARY_PATH") = Path.Combine(stubs, "stubs", "lib")
        Host = Process.Start(info)
        AddHandler Host.OutputDataReceived, Sub(s, e) Add(Received, e.Data)
        AddHandler Host.ErrorDataReceived, Sub(s, e) Add(Errors, e.Data)
        Host.BeginOutputReadLine()
        Host.BeginErrorReadLine()
    End Sub

    Private Shared Sub Add(ByVal lines As List(Of String), ByVal line As String)
        ' A Nothing line is skipped, so the end-of-stream event adds nothing.
        If line IsNot Nothing Then SyncLock lines : lines.Add(line) : End SyncLock
    End Sub

    Public Shared Function Copy(ByVal lines As List(Of String)) As List(Of String)
        ' Callers enumerate a snapshot, so the output handlers can keep adding while they read.
        SyncLock lines : Return New List(Of String)(lines) : End SyncLock
    End Function

    ''' <summary>The probe's lines that start with kind ("log:", "row:", ...), without it.</summary>
    Public Function Shown(ByVal kind As String) As List(Of String)
        Dim lines As New List(Of String)
        Try
            ' A missing file, including the moment between the probe's delete and move, raises an
            ' IOException and yields an empty list; Shown("") returns every line.
            For Each line As String In File.ReadAllLines(probeFile)
                If line.StartsWith(kind) Then lines.Add(line.Substring(kind.Length))
            Next
        Catch ex As IOException
        End Try
        Return lines
    End Function

    Public Sub Send(ByVal line As String)
        Host.StandardInput.WriteLine(line)
        Host.StandardInput.Flush()
    End Sub

    Public Sub Press(ByVal command As String)
        ' Overwrites any command the probe has not yet picked up. The probe runs it on its next
        ' tick, within about 200 ms, and then deletes it.
        File.WriteAllText(probeFile & ".cmd", command)
    End Sub

    ''' <summary>The host's window handle, from NNPing's handshake.</summary>
    Public Function Hwnd() As String
        WaitFor(Function() Copy(Received).Exists(Function(l) l.StartsWith("nnping alive hwnd ")), "handshake")
        ' Only the first received line is parsed, so the digits come from it alone.
        Return Regex.Match(Copy(Received)(0), "^nnping alive hwnd (\d+)$").Groups(1).Value
    End Function

    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal seconds As Integer = 30)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > until Then
                ' Failing here ends the wait with everything captured so far.
                Assert.True(False, "Timed out waiting for " & what & ". Received: " & String.Join(" / ", Copy(Received)) &
                            " Shown: " & String.Join(" / ", Shown("")) & " Errors: " & String.Join(" / ", Copy(Errors)))
            End If
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Host.HasExited Then
            ' Kills the host's child processes first, because Host.Kill only ends the host itself.
            Process.Start("pkill", "-KILL -P " & Host.Id).WaitForExit()
            Host.Kill()
        End If
        Host.WaitForExit()
        File.Delete(probeFile)
    End Sub
End Class
