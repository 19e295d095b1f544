' Monitors a set of IP addresses with ICMP pings on behalf of a host window and reports each
' node's up/down state back to that window. Startup arguments and later WM_USER text commands both
' end in WMReceive, which adds or removes entries in node_table and starts PingTimer. Each timer
' tick starts one background PingThread per node not already locked in lock(). The thread updates
' the grid and a per-node retry counter, then sends state messages and plays sounds. Node slot n
' shares index n across node_table, newstate, reply and lock, and uses grid row n-1.
Imports System.Net.NetworkInformation
Imports System.Threading
Imports System.Data
Imports System.Text
Imports System.Runtime.InteropServices
Public Class NNPingFrm
    Inherits Form
    Private Declare Function sndPlaySound Lib "WINMM.DLL" Alias "sndPlaySoundA" _
(ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) _
    As IntPtr
    End Function
    ''' <summary>
    ''' Per-node monitoring state. status is -1 until the first reply and then holds the last ping
    ''' status (0 = success). retry_counter moves between 0 and high_water_mark. last_notified_state
    ''' is 100 after an up notification and 0 after a down one. hwnd is where this node's messages
    ''' go, and doc is echoed back in every message.
    ''' </summary>
    Public Structure node
        Dim ip_address As String
        Dim reply_address As String
        Dim status As Integer
        Dim retry_counter As Integer
        Dim up_retries As Integer
        Dim high_water_mark As Integer
        Dim up_wav As String
        Dim down_retries As Integer
        Dim down_wav As String
        Dim last_notified_state As Integer
        Dim hwnd As Int64
        Dim doc As Integer
    End Structure
    Dim node_count As Integer
    ''' <summary>
    ''' Slot 0 is never used; nodes live in slots 1..node_count. Load resizes this to MaxNNPing.
    ''' </summary>
    Dim node_table(20) As node
    ''' <summary>
    ''' Shared output of ArgExtract. It holds the startup arguments first and is later reused for
    ''' the split address list in WMReceive.
    ''' </summary>
    Dim arg(20) As String
    Dim argn As Integer
    Dim hwnd As Integer
    ''' <summary>
    ''' Flags for sndPlaySound. PlayWav combines ASYNC, NODEFAULT and NOSTOP.
    ''' </summary>
    Const SND_SYNC = 0
    Const SND_ASYNC = 1
    Const SND_NODEFAULT = 2
    Const SND_LOOP = 8
    Const SND_NOSTOP = 16
    Dim wflags As Long
    Dim table As DataTable
    ''' <summary>
    ''' Ping timeout in milliseconds. Load replaces it from the startup arguments and keeps 120 when
    ''' that value is missing or zero.
    ''' </summary>
    Dim timeout As Integer = 120
    ''' <summary>
    ''' Parallel per-slot arrays written by PingThread. A true lock(n) means a ping for slot n is
    ''' still in flight.
    ''' </summary>
    Dim newstate(10) As Integer
    Dim reply(10) As PingReply
    Dim lock(10) As Boolean
    Dim options As New PingOptions
    Dim pingbuffer() As Byte
    Dim trd As Thread
    Dim MaxNNPing As Integer
    ''' <summary>
    ''' Bit mask. Bit 1 logs start/stop and the initial state, bit 2 logs every status change, and
    ''' bit 4 logs up/down transitions. The default 5 enables bits 1 and 4.
    ''' </summary>
    Dim logging_level As Integer = 5
    Dim ping_interval As Integer = 1000
    ''' <summary>
    ''' Codes sent back to the host as the state field of each "N" message. Their values come from
    ''' the stored user preferences in Load.
    ''' </summary>
    Dim state_up As Integer

    Dim state_down As Integer
    Dim state_transition_up As Integer
    Dim state_transition_down As Integer
    Dim state_dead As Integer
    Public Delegate Sub loggCallback(dvalue As String)

    Private WithEvents BS As New BuildString
    ''' <summary>
    ''' Intercepts WM_USER and passes its LParam to BS.ReceiveChar. Returning early keeps these
    ''' messages away from the base handler; every other message goes through normally.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_USER As Integer = &H400
        Select Case m.Msg
            Case WM_USER
                BS.ReceiveChar(m.LParam)
                Return
        End Select
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Handles one text command. "ping" adds or removes nodes, "terminate" ends the process and
    ''' "debugform" shows the debug list. For "ping", positions are 2 = reply window handle, 3 =
    ''' address or semicolon-separated list, 5/6 = up retries and sound, 7/8 = down retries and
    ''' sound, 9 = on/off/other, 10 = logging level, 11 = doc value.
    ''' </summary>
    Private Sub WMReceive(ByVal parameters As String) Handles BS.StringOK
        Dim found As Boolean
        Dim i As Integer
        Dim n As Integer
        Dim retries As Integer
        Dim argn As Integer
        Dim ipaddress As String
        Dim arg(32) As String
        Dim row As DataRow
        DebugWindow("WMrx: " & parameters)
        LocalArgExtract(parameters, " ", arg, argn)
        Select Case LCase(arg(1))
            Case "ping"
                ' A semicolon list is split into the shared Me.arg/Me.argn. A single address is
                ' stored as a one-item list, so the loop below handles both cases the same way.
                If InStr(arg(3), ";") > 0 Then
                    ArgExtract(arg(3), ";")
                Else
                    Me.argn = 1
                    Me.arg(1) = arg(3)
                End If
                If Len(arg(10)) > 0 Then
                    ' "!" is a placeholder that keeps the current logging level while still
                    ' filling the position.
                    If arg(10) <> "!" Then
                        logging_level = Val(arg(10))
                    End If
                End If
                For n = 1 To Me.argn
                    ipaddress = Me.arg(n)
                    'search the node_table to see if the ip address is already being pinged
                    found = False
                    ' Linear search; on a match, i stays at the matching slot for the removal code
                    ' below.
                    For i = 1 To node_count
                        If node_table(i).ip_address = ipaddress Then
                            found = True
                            Exit For
                        End If
                    Next i
                    If found Then
                        ' An existing node is removed for any arg(9) except "on". "off" and any
                        ' other value therefore toggle a running node off.
                        If LCase(arg(9)) <> "on" Then
                            SendMessage("Delete " & node_table(i).ip_address & " " & node_table(i).doc, node_table(i).hwnd)
                            If logging_level And 1 Then
                                Logg(Date.Now.ToString & ". Stopped pinging node " & node_table(i).ip_address & ".")
                            End If
                            node_table(i).ip_address = ""
                            Dim b As Integer
                            If i < node_count Then
                                ' Removal shifts every later slot and its first four grid cells up
                                ' by one. This keeps slots 1..node_count contiguous and row n-1
                                ' aligned with slot n. The last slot and row are then blanked.
                                For b = i To node_count - 1
                                    node_table(b) = node_table(b + 1)
                                    Dim c As Integer
                                    For c = 0 To 3
                                        DataGridView1.Rows(b - 1).Cells(c).Value = DataGridView1.Rows(b).Cells(c).Value
                                    Next
                                Next
                            End If
                            node_table(node_count).ip_address = ""
                            Dim d As Integer
                            For d = 0 To 3
                                DataGridView1.Rows(node_count - 1).Cells(d).Value = ""
                            Next
                            node_count = node_count - 1
                            If node_count = 0 Then
                                ' The form closes once the last node has been removed.
                                Me.Close()
                            End If

                        End If

                    Else
                        ' A new node is added for any arg(9) except "off", so "on" and other
                        ' values both start pinging.
                        If LCase(arg(9)) <> "off" Then
                            If node_count < MaxNNPing Then
                                node_count += 1
                                node_table(node_count).hwnd = arg(2)
                                node_table(node_count).ip_address = ipaddress
                                node_table(node_count).status = -1
                                retries = Val(arg(5))
                                ' high_water_mark is up retries times down retries, and each step
                                ' size is that product divided by one count. With up=3 and down=5:
                                ' mark=15, up step=15/3=5, down step=15/5=3. A down node therefore
                                ' needs 3 successes to reach 15, and an up node needs 5 failures
                                ' to reach 0.
                                node_table(node_count).high_water_mark = Val(arg(5)) * Val(arg(7))
                                node_table(node_count).up_retries = node_table(node_count).high_water_mark / retries
                                node_table(node_count).up_wav = QuoteStrip(arg(6))
                                retries = Val(arg(7))
                                node_table(node_count).down_retries = node_table(node_count).high_water_mark / retries
                                node_table(node_count).down_wav = QuoteStrip(arg(8))
                                node_table(node_count).doc = Val(arg(11))
                                ' The bound table starts with 9 rows. A row is appended only once
                                ' node_count exceeds the row count plus one.
                                If node_count > table.Rows.Count + 1 Then
                                    row = table.NewRow
                                    table.Rows.Add(row)
                                End If

                                Me.DataGridView1.Rows(node_count - 1).Cells(0).Value = ipaddress
                                If logging_level And 1 Then
                                    Logg(Date.Now.ToString & ". Started pinging node " & node_table(node_count).ip_address & ".")
                                End If

                            Else
                                Beep()
                                If logging_level And 1 Then
                                    Logg(Date.Now.ToString & ". Sorry, NNPing is limited to pinging " & Trim(Str(MaxNNPing)) & " nodes.")
                                End If
                            End If
                            ' Pinging starts when the first node is added; the timer is never
                            ' stopped here.
                            If PingTimer.Enabled = False Then
                                PingTimer.Enabled = True
                            End If
                        End If
                    End If
                Next n
            Case "terminate"
                End
            Case "debugform"
                If DebugForm.Visible = True Then
                    DebugForm.Focus()
                Else
                    DebugForm.Show()
                End If
        End Select


    End Sub
    ''' <summary>
    ''' Sends text to another window through BS.SendStringPublic. Nothing is sent when hwnd is 0 or
    ''' the text is empty, which covers the case where no handle was given on the command line.
    ''' </summary>
    Private Sub SendMessage(ByRef a As String, ByVal hwnd As Integer)
        Const WM_USER As Integer = &H400
        Dim x As Integer
        DebugWindow(Date.Now & ": WMtx: (" & hwnd.ToString & "):" & a)
        If hwnd <> 0 And a <> "" Then
            x = BS.SendStringPublic(hwnd, WM_USER, 0, a)
            DebugWindow("BS.SendStringpublic() returned " & x)
        End If
    End Sub

    Private Sub NNPingFrm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Tells the launching window this instance is going away. DoEvents then lets pending
        ' messages be pumped before the form closes.
        SendMessage("terminating", hwnd)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Reads limits and state codes from preferences, then sizes the per-slot arrays. It parses the
    ''' command line, prepares the grid and announces itself to the sender window. When enough
    ''' arguments are present, it feeds the command line back through WMReceive as a "ping" command.
    ''' </summary>
    Private Sub NNPingFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim parameters As String
        Dim i As Integer
        Dim row As DataRow

        ' GetSetting returns the given default when no value is stored, so MaxPing is 10 and the
        ' state codes are 34/4/3/1/37 on a fresh install.
        MaxNNPing = CInt(GetSetting("netpadpro", "User Preferences", "MaxPing", "10"))
        state_down = Val(GetSetting("netpadpro", "User Preferences", "StateDown", "34"))
        state_transition_down = Val(GetSetting("netpadpro", "User Preferences", "StateTransitionDown", "4"))
        state_transition_up = Val(GetSetting("netpadpro", "User Preferences", "StateTransitionUp", "3"))
        state_up = Val(GetSetting("netpadpro", "User Preferences", "StateUp", "1"))
        state_dead = Val(GetSetting("netpadpro", "User Preferences", "StateDead", "37"))
        ' ReDim Preserve sets the upper bound to MaxNNPing, so valid slots are 1..MaxNNPing. This
        ' is what the node_count < MaxNNPing check in WMReceive guards.
        ReDim Preserve newstate(MaxNNPing)
        ReDim Preserve reply(MaxNNPing)
        ReDim Preserve lock(MaxNNPing)
        ReDim Preserve node_table(MaxNNPing)
        Logg("Network Notepad Ping version " & Me.GetType.Assembly.GetName.Version.ToString)
        Logg(Chr(169) & " " & My.Application.Info.Copyright)
        Logg("")
        DebugWindow("Command$=" & Command())

        ' Command-line positions here are 1 = sender window handle, 2 = address, 3 = timeout and 9
        ' = logging level. argn = 0 means no arguments at all, which triggers the usage text.
        ArgExtract(Command(), " ")
        If argn = 0 Then
            Logg("NNping is a plugin for Network Notepad Pro. Define a function button like this:")
            Logg("Command: nnping $ipaddress 1000 3 up.wav 3 down.wav")
            Logg("Display: NNPing $IPADDRESS")
            Logg("The command parameters are:")
            Logg("nnping <ip address> <timeout> <up retries> <up sound> <down retries> <down sound> <on|off|auto> <logging level>")
            Logg("")
        End If
        Logg("MaxPing=" & MaxNNPing)

        timeout = Val(arg(3))
        If timeout = 0 Then
            timeout = 120
        End If
        DebugWindow("Timeout=" & timeout)
        hwnd = Val(arg(1))
        DebugWindow("Sender hwnd=" & hwnd)

        table = New DataTable
        ' Nine empty rows give the grid rows that WMReceive can write into by index before any
        ' node exists.
        For i = 1 To 9
            row = table.NewRow
            table.Rows.Add(row)
        Next i
        Me.DataGridView1.DataSource = table
        Me.DataGridView1.Columns(0).Width = 100
        Me.DataGridView1.Columns(1).Width = 100
        Me.DataGridView1.Columns(2).Width = 200
        Me.DataGridView1.Columns(3).Width = 40
        Me.DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        If Len(arg(9)) > 0 Then
            If arg(9) <> "!" Then
                logging_level = Val(arg(9))

            End If
        End If
        'handshake with NNPro so it'll leave us alone
        parameters = "nnping alive hwnd " & Trim(hwnd.ToString)
        SendMessage(parameters, hwnd)
        'wait until NNPro's WndProc() has been returned to. We know that's completed when the communicate message is removed from the message queue.
        For i = 1 To 10000
            Application.DoEvents()
        Next
        'If we're called from the commandline, $a will be assigned a parameter group. If the intention was to pass this
        'to ourself, right here we send ourself a WM_USER message. Basically we're auto-params for the WMReceive() event handler
        'When this message comes back, it'll look as if it came from oputside
        If argn = 7 Or argn = 8 Or argn = 9 Or argn = 10 Then
            parameters = "ping " & Command()
            WMReceive(parameters)
        End If
        ' The interval is set after the self-call above, which may already have enabled the timer.
        PingTimer.Interval = ping_interval


    End Sub
    ''' <summary>
    ''' Called from ping threads as well as the UI thread. Off the UI thread it re-invokes itself
    ''' through Invoke, so the list is only touched on the form's thread. The list is cleared once
    ''' it passes 30000 items, and selecting the last item keeps it scrolled to the end.
    ''' </summary>
    Public Sub DebugWindow(s As String)
        If Me.InvokeRequired Then
            Dim d As New loggCallback(AddressOf DebugWindow)
            Me.Invoke(d, New Object() {s})
        Else
            If DebugForm.List.Items.Count > 30000 Then
                DebugForm.List.Items.Clear()
            End If
            DebugForm.List.SelectedIndex = -1
            DebugForm.List.Items.Add(s)
            DebugForm.List.SelectedIndex = DebugForm.List.Items.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' A path whose second character is ":" or that starts with "\" is used as is; anything else is
    ''' taken relative to the application directory. Returns 1 when the file is missing, otherwise
    ''' the sndPlaySound result.
    ''' </summary>
    Public Function PlayWav(ByVal soundname As String) As Long
        Dim filename As String
        Dim a As Long
        ' ASYNC returns at once and NODEFAULT suppresses the system fallback sound. NOSTOP makes
        ' the call fail rather than cut off a sound already playing.
        wflags = SND_ASYNC Or SND_NODEFAULT Or SND_NOSTOP
        If Mid(soundname, 2, 1) = ":" Or Microsoft.VisualBasic.Left(soundname, 1) = "\" Then
            filename = soundname
        Else
            filename = System.AppDomain.CurrentDomain.BaseDirectory + soundname
        End If
        If My.Computer.FileSystem.FileExists(filename) Then
            a = sndPlaySound(filename, wflags)
        Else
            DebugWindow("Error in playwav(): " & filename & " does not exist")
            Return 1
        End If
        Return a
    End Function

    Private Sub PingTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PingTimer.Tick
        Dim i As Integer
        Dim icon_status As Integer
        ' The timer is disabled during the tick because the DoEvents calls below could otherwise
        ' let another Tick run inside this one.
        PingTimer.Enabled = False
        options.DontFragment = True
        ' A fixed 32-byte ASCII payload is sent with the don't-fragment flag.
        Dim data As String = "Network Notepad Ping Packet 1234"
        pingbuffer = Encoding.ASCII.GetBytes(data)
        'start pinging every address in the node_table()
        For i = 1 To node_count
            Application.DoEvents()
            ' A slot whose previous ping has not finished is skipped. This keeps at most one
            ' thread per node; PingThread clears the flag when done.
            If lock(i) = False Then
                lock(i) = True
                trd = New Thread(AddressOf PingThread)
                ' Background threads do not keep the process alive after the form closes. trd only
                ' ever holds the most recently started thread.
                trd.IsBackground = True
                trd.Start(i)
            End If
        Next i
        ' Picks the window icon from all nodes. Any node still at status -1 leaves the icon
        ' unchanged. Otherwise red (2) wins over yellow (1) and yellow over green (0). Yellow
        ' means 0 < retry_counter < high_water_mark; red means a non-success status outside that
        ' band.
        icon_status = -1
        For i = 1 To node_count
            If node_table(i).status = -1 Then
                icon_status = -1
                Exit For
            End If
            If node_table(i).retry_counter < node_table(i).high_water_mark And node_table(i).retry_counter > 0 Then
                If icon_status <= 0 Then
                    icon_status = 1
                End If
            Else
                If node_table(i).status > 0 Then
                    If icon_status <= 1 Then
                        icon_status = 2
                    End If
                Else
                    If node_table(i).status = 0 Then
                        If icon_status < 0 Then
                            icon_status = 0
                        End If
                    End If
                End If
            End If
        Next i
        Select Case icon_status
            Case 0
                Me.Icon = My.Resources.bboxgreen
            Case 1
                Me.Icon = My.Resources.bboxyellow
            Case 2
                Me.Icon = My.Resources.bboxred

        End Select
        Application.DoEvents()
        PingTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on a worker thread for slot n (passed as param). It pings once, records the result in
    ''' the grid, then moves the node's retry_counter toward 0 or high_water_mark. It decides
    ''' whether to notify the owner window and play a sound, then stores the new status and releases
    ''' lock(n).
    ''' </summary>
    Public Sub PingThread(ByVal param As Object)
        Dim pingsender As New Ping
        Dim Reply_meaning As String
        Dim datetime As String = Date.Now.ToString
        Dim doc As Integer = -1
        Dim wav As String = ""
        Dim statusline As String
        Dim n As Integer
        Dim old_ip_address As String

        n = param
        ' The address is captured before the blocking Send. If WMReceive removes or shifts nodes
        ' meanwhile, the slot's address differs afterwards and the result is discarded.
        old_ip_address = node_table(n).ip_address

        Try
            reply(n) = pingsender.Send(node_table(n).ip_address, timeout, pingbuffer, options)
            newstate(n) = reply(n).Status
        Catch
            DebugWindow("Pingsender.send failed with exception.")
            ' Any exception from Send is recorded as 999, which LookupState reports as a name
            ' resolution failure.
            newstate(n) = 999
        End Try
        pingsender.Dispose()
        If old_ip_address = node_table(n).ip_address Then
            If newstate(n) = 0 Then
                ' Column 2 gains one character per ping, "!" for a reply and "." otherwise. It is
                ' trimmed to its last 60 characters, so it reads as a rolling history.
                statusline = GetCell(DataGridView1, n - 1, 2) & "!"
                SetCell(DataGridView1, n - 1, 3, reply(n).RoundtripTime.ToString & "ms")
                node_table(n).reply_address = reply(n).Address.ToString
            Else
                statusline = GetCell(DataGridView1, n - 1, 2) & "."
                SetCell(DataGridView1, n - 1, 3, "--ms")
                node_table(n).reply_address = ""
            End If
            If Len(statusline) > 60 Then
                statusline = Microsoft.VisualBasic.Right(statusline, 60)
            End If
            SetCell(DataGridView1, n - 1, 2, statusline)
            If node_table(n).reply_address <> "" Then
                SetCell(DataGridView1, n - 1, 1, node_table(n).reply_address)
            End If
            Reply_meaning = LookupState(newstate(n))

            ' Logs only when the status value changes. The first result is logged as the initial
            ' state under bit 1; later changes are logged under bit 2.
            If node_table(n).status <> newstate(n) Then
                DebugWindow("node_table(" & n & ")=" & node_table(n).status.ToString)
                DebugWindow("newstate(" & n & ")=" & newstate(n).ToString)
                If node_table(n).status = -1 Then
                    If logging_level And 1 Then
                        Logg(datetime & ". Node " & node_table(n).ip_address & " initial state is" & Reply_meaning & ".")
                    End If
                Else
                    If logging_level And 2 Then
                        Logg(datetime & ". Node " & node_table(n).ip_address & " changed state to" & Reply_meaning & ".")
                    End If
                End If
            End If
            ' The first result places the counter at an end of its range. A success sets it to the
            ' full mark and a failure sets it to 0. The matching doc is sent, while the wav stays
            ' empty so no sound plays.
            If node_table(n).status = -1 Then
                If newstate(n) = 0 Then
                    node_table(n).last_notified_state = 100
                    node_table(n).retry_counter = node_table(n).high_water_mark
                    doc = state_up
                Else
                    node_table(n).last_notified_state = 0
                    node_table(n).retry_counter = 0
                    doc = state_down
                End If
            End If
            ' The reply address is sent as one space-separated field. "!" keeps the field count
            ' fixed when there was no reply.
            If node_table(n).reply_address = "" Then
                node_table(n).reply_address = "!"
            End If
            If newstate(n) = 0 Then
                ' At high_water_mark a further success leaves doc at -1, so a steady up node sends
                ' nothing. Below it each success adds up_retries and sends state_transition_up
                ' until the mark is reached.
                If node_table(n).retry_counter < node_table(n).high_water_mark Then
                    node_table(n).retry_counter += node_table(n).up_retries
                    If node_table(n).retry_counter >= node_table(n).high_water_mark Then
                        node_table(n).retry_counter = node_table(n).high_water_mark
                        ' The up sound and log entry fire only on a change from a down
                        ' notification, not at each arrival at the mark.
                        If node_table(n).last_notified_state = 0 Then
                            node_table(n).last_notified_state = 100
                            wav = node_table(n).up_wav
                            If logging_level And 4 Then
                                Logg(datetime & ". Node " & node_table(n).ip_address & " is up.")
                            End If
                        End If
                        doc = state_up
                        DebugWindow("+message=" & doc)
                    Else
                        doc = state_transition_up
                        DebugWindow("+message=" & doc)
                    End If
                End If
            Else
                ' A failure with the counter already at 0 sends nothing. Otherwise down_retries is
                ' subtracted; with the 3/5 example an up node goes 15, 12, 9, 6, 3, 0, sending
                ' state_transition_down four times and state_down on the fifth failure.
                If node_table(n).retry_counter > 0 Then
                    node_table(n).retry_counter -= node_table(n).down_retries
                    If node_table(n).retry_counter <= 0 Then
                        node_table(n).retry_counter = 0
                        ' state_down is sent only if the last notification was not already down.
                        ' The down sound plays only when coming from an up notification.
                        If node_table(n).last_notified_state <> 0 Then
                            doc = state_down
                            DebugWindow("-message=" & doc)
                        Else
                            doc = -1
                        End If
                        If node_table(n).last_notified_state = 100 Then
                            node_table(n).last_notified_state = 0
                            wav = node_table(n).down_wav
                            If logging_level And 4 Then
                                Logg(datetime & ". Node " & node_table(n).ip_address & " is" & Reply_meaning)
                            End If
                        End If
                    Else
                        doc = state_transition_down
                        DebugWindow("-message=" & doc)
                    End If
                End If
            End If

            If doc <> -1 Then
                DebugWindow("Calling sendmessage()")
                ' Message format: "N", slot number, address, reply address, state code, "!", and
                ' the node's doc value, separated by spaces.
                SendMessage("N " & n.ToString & " " & node_table(n).ip_address & " " & node_table(n).reply_address & " " & doc.ToString & " ! " & node_table(n).doc, node_table(n).hwnd)
            End If
            If wav <> "" Then
                DebugWindow("Playing wav file")
                PlayWav(wav)
            End If
            ' Stored after the comparison above so the next ping compares against this result.
            node_table(n).status = newstate(n)
        End If

        ' Released even when the result was discarded, so the slot can be pinged again on the next
        ' tick.
        lock(n) = False

    End Sub


    ''' <summary>
    ''' Maps a ping status to text that follows "is" or "state to" in log lines, hence the leading
    ''' space. Codes without a named IPStatus member are matched by number, 999 is the value
    ''' PingThread uses for exceptions, and anything else is shown as its number.
    ''' </summary>
    Public Function LookupState(ByRef state As Integer) As String
        Dim Reply_meaning As String
        Select Case state
            Case IPStatus.Success
                Reply_meaning = " up"
            Case IPStatus.TimedOut
                Reply_meaning = " down. Request Timed Out"
            Case 11001
                Reply_meaning = " down. Buffer Too Small"
            Case IPStatus.DestinationNetworkUnreachable
                Reply_meaning = " down. Destination Net Unreachable"
            Case IPStatus.DestinationHostUnreachable
                Reply_meaning = " down. Destination Host Unreachable"
            Case IPStatus.DestinationProtocolUnreachable
                Reply_meaning = " down. Destination Protocol Unreachable"

            Case IPStatus.DestinationPortUnreachable
                Reply_meaning = " down. Destination Port Unreachable"
            Case IPStatus.NoResources
                Reply_meaning = " down. No Resources"
            Case IPStatus.BadOption
                Reply_meaning = " down. Bad Option"
            Case IPStatus.HardwareError
                Reply_meaning = " down. Hardware Error"
            Case IPStatus.PacketTooBig
                Reply_meaning = " down. Packet Too Big"
            Case 11011
                Reply_meaning = " down. Bad Request"

            Case IPStatus.BadRoute
                Reply_meaning = " down. Bad Route"
            Case IPStatus.TtlExpired
                Reply_meaning = " down. TimeToLive Expired Transit"
            Case IPStatus.TtlReassemblyTimeExceeded
                Reply_meaning = " down. TimeToLive Expired Reassembly"
            Case IPStatus.ParameterProblem
                Reply_meaning = " down. Parameter Problem"
            Case IPStatus.SourceQuench
                Reply_meaning = " down. Source Quench"
            Case 11017
                Reply_meaning = " down. Option Too Big"

            Case IPStatus.BadDestination
                Reply_meaning = " down. Bad Destination"
            Case 11032
                Reply_meaning = " down. Negotiating IPSEC"
            Case 11050
                Reply_meaning = " down. General Failure"
            Case 999
                Reply_meaning = " down. Name Resolution Failed"
            Case Else
                Reply_meaning = " down. Error " & state.ToString

        End Select
        Return Reply_meaning

    End Function

    ''' <summary>
    ''' Splits text on a separator into the shared arg/argn. A token starting with a double quote
    ''' runs to the next quote and keeps both quotes, so `"a b.wav"` stays one token. With a space
    ''' separator leading and trailing spaces are trimmed each round. Empty input gives argn = 0,
    ''' and entries after argn are blanked.
    ''' </summary>
    Public Sub ArgExtract(ByVal remaining As String, ByVal seperater As String)
        Dim i, j As Integer
        i = 1
        Do
            If seperater = " " Then
                remaining = Trim(remaining)
            End If
            If Microsoft.VisualBasic.Left(remaining, 1) = Chr(34) Then
                If InStr(2, remaining, Chr(34)) = 0 Then
                    arg(i) = remaining
                    remaining = ""
                    i = i + 1
                Else
                    arg(i) = Microsoft.VisualBasic.Left(remaining, InStr(2, remaining, Chr(34)))
                    i = i + 1
                    ' Text right after a closing quote, such as `"a"b`, becomes the start of the
                    ' next token, with no separator required.
                    If InStr(2, remaining, Chr(34)) < Len(remaining) Then
                        remaining = Mid(remaining, InStr(2, remaining, Chr(34)) + 1)
                    Else
                        remaining = ""
                    End If
                End If
            Else
                If InStr(remaining, seperater) > 0 Then
                    arg(i) = Microsoft.VisualBasic.Left(remaining, InStr(remaining, seperater) - 1)
                    i = i + 1
                    remaining = Mid(remaining, InStr(remaining, seperater) + 1)
                Else
                    If Len(remaining) > 0 Then
                        arg(i) = remaining
                        remaining = ""
                        i = i + 1
                    End If
                End If
            End If
            ' The array grows ten entries at a time so a long list never overruns it.
            If i > UBound(arg) Then
                ReDim Preserve arg(UBound(arg) + 10)
            End If
        Loop While Len(remaining) <> 0
        arg(i) = remaining
        If remaining = "" Then
            argn = i - 1
        Else
            argn = i
        End If
        For j = argn + 1 To UBound(arg)
            arg(j) = ""
        Next j
    End Sub

    ''' <summary>
    ''' Same splitting as ArgExtract, but into the caller's array and count. A trailing empty piece
    ''' is still stored as a token, so empty input gives argn = 1 with arg(1) = "".
    ''' </summary>
    Public Sub LocalArgExtract(ByVal remaining As String, ByVal seperater As String, ByRef external_arg() As String, ByRef external_argn As Integer)
        Dim i, j As Integer
        i = 1
        Do
            If seperater = " " Then
                remaining = Trim(remaining)
            End If
            If Microsoft.VisualBasic.Left(remaining, 1) = Chr(34) Then
                If InStr(2, remaining, Chr(34)) = 0 Then
                    external_arg(i) = remaining
                    remaining = ""
                    i = i + 1
                Else
                    external_arg(i) = Microsoft.VisualBasic.Left(remaining, InStr(2, remaining, Chr(34)))
                    i = i + 1
                    If InStr(2, remaining, Chr(34)) < Len(remaining) Then
                        remaining = Mid(remaining, InStr(2, remaining, Chr(34)) + 1)
                    Else
                        remaining = ""
                    End If
                End If
            Else
                If InStr(remaining, seperater) > 0 Then
                    external_arg(i) = Microsoft.VisualBasic.Left(remaining, InStr(remaining, seperater) - 1)
                    i = i + 1
                    remaining = Mid(remaining, InStr(remaining, seperater) + 1)
                Else
                    external_arg(i) = remaining
                    remaining = ""
                    i = i + 1
                End If
            End If
            ' Beyond 32 tokens the caller's array is grown to exactly i.
            If i > 32 Then
                ReDim Preserve external_arg(i)
            End If
        Loop While Len(remaining) <> 0
        external_arg(i) = remaining
        If remaining = "" Then
            external_argn = i - 1
        Else
            external_argn = i
        End If
        For j = external_argn + 1 To 32

            external_arg(j) = ""
        Next
    End Sub

    ''' <summary>
    ''' Same cross-thread pattern as DebugWindow, but for the main log list.
    ''' </summary>
    Public Sub Logg(ByVal s As String)
        If LoggLst.InvokeRequired Then
            Dim d As New loggCallback(AddressOf Logg)
            Me.Invoke(d, New Object() {s})
        Else
            If LoggLst.Items.Count > 30000 Then
                LoggLst.Items.Clear()
            End If
            LoggLst.SelectedIndex = -1
            LoggLst.Items.Add(s)
            LoggLst.SelectedIndex = LoggLst.Items.Count - 1
        End If
    End Sub

    Private Sub LoggLst_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LoggLst.KeyPress
        Dim sb As New System.Text.StringBuilder
        Dim item As Object

        ' Character code 3 is Ctrl+C. Selected log lines are copied joined by CR LF. The clipboard
        ' is cleared even when nothing is selected, and the selection is dropped afterwards.
        If Asc(e.KeyChar) = 3 Then

            For Each item In LoggLst.SelectedItems

                sb.Append(DirectCast(item, String))
                sb.Append(ControlChars.Cr)
                sb.Append(ControlChars.Lf)
            Next

            Clipboard.Clear()
            If sb.Length > 0 Then
                Clipboard.SetText(sb.ToString)
            End If

            LoggLst.SelectedItems.Clear()
        End If

    End Sub
    ''' <summary>
    ''' Removes one leading quote and text from the closing quote on. `"up.wav"` becomes up.wav and
    ''' `"up.wav` also becomes up.wav; strings without a leading quote are returned unchanged.
    ''' </summary>
    Public Function QuoteStrip(ByVal thestring As String) As String
        Dim f As Integer
        If Microsoft.VisualBasic.Left(thestring, 1) = Chr(34) Then
            f = InStr(Mid(thestring, 2), Chr(34))
            If f > 0 Then
                Return Mid(thestring, 2, InStr(2, thestring, Chr(34)) - 2)
            Else
                Return Mid(thestring, 2)
            End If
        Else
            Return thestring
        End If
    End Function

End Class
