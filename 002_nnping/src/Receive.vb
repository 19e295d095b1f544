Imports System.Threading
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Text
Imports System.Data

Public Class receive
    ''' <summary>
    ''' One pinged address. Slots run from 1 to node_count; index 0 is never filled.
    ''' </summary>
    Shadows Structure node
        Dim ip_address As String                 'Address that will receive pings
        Dim reply_address As String
        Dim status As Integer                    'The current status of the node.
        Dim retry_counter As Integer             'Nodes transition between up and down states in a controlled matter. Retry_counter is compared 
        'with high_water_mark to decide whether to notify up of down.
        Dim up_retries As Integer                'When up, retry_counter is advanced by up_retries each time the node is tested.
        Dim high_water_mark As Integer           'When up, a node must get this high to be declared up.
        Dim up_wav As String
        Dim down_retries As Integer                'When down, retry_counter is decremented by down_retries each time the node is tested.
        Dim down_wav As String
        Dim last_notified_state As Integer
        Dim hwnd As Long                        'Sender's window handle
    End Structure
    Private node_count As Integer
    Private node_table(20) As node
    Private arg(20) As String                    'parameters that are parsed into command line
    Private argn As Integer
    Dim hwnd As Integer
    Private Const SND_SYNC As Integer = 0
    Private Const SND_ASYNC As Integer = 1
    Private Const SND_NODEFAULT As Integer = 2
    Private Const SND_LOOP As Integer = 8
    Private Const SND_NOSTOP As Integer = 16
    Private Declare Function sndPlaySound Lib "WINMM.DLL" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
    Dim wflags As Long
    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, _
                                ByVal lpWindowName As String) As IntPtr
    Private table As DataTable                      'contains the DatagridView for the current 
    'configuration of things being pinged
    Private timeout As Integer = 120                 'timeout value for PING process in MS
    Private newstate(10) As Integer
    Private reply(10) As PingReply
    Private lock(10) As Boolean                       'prevent simultanious ping execution
    Private options As PingOptions = New PingOptions()  'Do not fragment packets
    Dim pingbuffer() As Byte                      'ping content
    Dim trd As Thread
    Dim MaxNNPing As Integer
    Private Sub WM_Receive(ByVal parameters As String) Handles BS.StringOK
        Dim b As String 'scratch variable
        Dim n As Integer
        Dim found As Boolean
        Dim pstring(32) As String
        Dim pn As Integer

        debugwindow("WMrx: " & parameters)

        'extract parameters
        local_argextract(parameters, " ", pstring, pn)

        ' Fields after splitting on spaces: 2 reply window handle, 3 addresses, 5 up count, 6 up
        ' sound, 7 down count, 8 down sound, 9 mode, 11 logging level.
        Select Case LCase(pstring(1))
            Case "ping"
                ' Several addresses separated by ';' all share the remaining fields.
                If InStr(pstring(3), ";") > 0 Then
                    argextract(pstring(3), ";")
                Else
                    argn = 1
                    arg(1) = pstring(3)
                End If
                ' logging_level is a bit mask: 1 logs start, stop, limit and initial state, 2
                ' every raw state change, 4 debounced up and down. The default of 5 enables 1 and
                ' 4.
                If Len(pstring(11)) > 0 Then logging_level = Val(pstring(11))

                For j As Integer = 1 To argn
                    b = arg(j)

                    found = False
                    For n = 1 To node_count
                        If node_table(n).ip_address = b Then
                            found = True
                            Exit For
                        End If
                    Next n
                    If found = True Then
                        ' Only "on" keeps an existing node and only "off" blocks adding, so any
                        ' other mode, such as auto, toggles the address.
                        If LCase(pstring(9)) <> "on" Then
                            send_message("Delete " & node_table(n).ip_address, node_table(n).hwnd)
                            If (logging_level And 1) <> 0 Then
                                logg(DateTime.Now.ToString & ". Stopped pinging node " & node_table(n).ip_address & ".")
                            End If

                            'delete the (n)th element from the node_table
                            node_table(n).ip_address = ""
                            ' Later slots and their grid rows move down one. Removing node 2 of 4
                            ' copies slot 3 to 2 and 4 to 3, and grid rows 2 to 1 and 3 to 2; the
                            ' last row is then blanked and the count drops.
                            If n < node_count Then
                                For m As Integer = n To node_count - 1
                                    node_table(m) = node_table(m + 1)
                                    'copy row on to the table for datagrid view
                                    For k As Integer = 0 To 3
                                        DataGridView1.Rows(m - 1).Cells(k).Value = _
                                        DataGridView1.Rows(m).Cells(k).Value
                                    Next
                                Next
                            End If
                            node_table(node_count).ip_address = ""
                            For k As Integer = 0 To 3
                                DataGridView1.Rows(node_count - 1).Cells(k).Value = ""
                            Next
                            node_count = node_count - 1
                            ' Removing the last node ends the whole process, not just this form.
                            If node_count = 0 Then
                                End
                            End If
                        End If
                    Else
                        If LCase(pstring(9)) <> "off" Then
                            'add the node_table element
                            If node_count < MaxNNPing Then
                                node_count = node_count + 1
                                ' Each node keeps the handle of the window that asked for it, and
                                ' its state messages go there rather than to the startup hwnd.
                                node_table(node_count).hwnd = CLng(pstring(2))
                                node_table(node_count).ip_address = b

                                ' -1 marks a node with no result yet. pingthread then
                                ' reinitialises retry_counter and last_notified_state, which a
                                ' reused slot still holds from its previous node.
                                node_table(node_count).status = -1

                                ' The two retry counts become step sizes on a shared scale:
                                ' high_water_mark is up count times down count, the up step equals
                                ' the down count and the down step equals the up count. With up 3
                                ' and down 5 the mark is 15, three successes climb 0, 5, 10, 15
                                ' and five failures fall 15, 12, 9, 6, 3, 0. Both counts are used
                                ' as divisors below.
                                n = Val(pstring(5))         'Up retries
                                node_table(node_count).high_water_mark = (Val(pstring(5)) * Val(pstring(7)))
                                node_table(node_count).up_retries = node_table(node_count).high_water_mark / n
                                node_table(node_count).up_wav = quote_strip(pstring(6))

                                n = Val(pstring(7))         ' down retries
                                node_table(node_count).down_retries = node_table(node_count).high_water_mark / n
                                node_table(node_count).down_wav = quote_strip(pstring(8))

                                ' The table starts with 9 rows, and grid index node_count - 1 can
                                ' also fall on the grid's trailing new row, so a table row is
                                ' added only once node_count passes Rows.Count + 1.
                                If node_count > table.Rows.Count + 1 Then
                                    Dim datarow = table.NewRow
                                    table.Rows.Add(datarow)
                                End If
                                DataGridView1.Rows(node_count - 1).Cells(0).Value = b

                                If (logging_level And 1) <> 0 Then
                                    logg(DateTime.Now.ToString & ". Started pinging node " & node_table(node_count).ip_address & ".")
                                End If
                            Else
                                Beep()
                                If (logging_level And 1) <> 0 Then
                                    logg(DateTime.Now.ToString & ". Sorry, NNPing is limited to pinging " & Trim(Str(MaxNNPing)) & " nodes.")
                                End If
                            End If

                            'make sure the timer is ON
                            If Timer1.Enabled = False Then Timer1.Enabled = True
                        End If
                    End If
                Next j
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

    Delegate Sub loggCallback(ByVal dvalue As String)

    Private Sub send_message(ByRef a As String, ByVal hwnd As Integer)
        Dim b As Integer

        debugwindow(DateTime.Now & ": WMtx: (" & hwnd.ToString & "):" & a)

        If hwnd <> 0 And a <> "" Then
            b = BS.SendStringpublic(hwnd, 1024, 0, a)
            debugwindow("BS.SendStringpublic() returned " & CStr(b))
        End If
    End Sub

    Private Sub receive_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        send_message("terminating", hwnd)
        Application.DoEvents()

    End Sub


    Private Sub receive_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' MaxPing from the registry, default 10, is the last usable slot; every per-node array is
        ' resized to it because slots run from 1 to MaxNNPing.
        MaxNNPing = GetSetting("netpadpro", "User Preferences", "MaxPing", "10")
        ReDim Preserve newstate(MaxNNPing), reply(MaxNNPing), lock(MaxNNPing), node_table(MaxNNPing)
        logg("Network Notepad Ping version " & Me.GetType().Assembly.GetName().Version.ToString())
        logg(Chr(169) & " " & My.Application.Info.Copyright)
        logg("")

        debugwindow("Command$=" & Command$())

        argextract(Command$(), " ")
        If argn = 0 Then
            logg("NNping is a plugin for Network Notepad Pro. Define a function button like this:")
            logg("Command: nnping $ipaddress 1000 3 up.wav 3 down.wav")
            logg("Display: NNPing $IPADDRESS")
            logg("The command parameters are:")
            logg("nnping <ip address> <timeout> <up retries> <up sound> <down retries> <down sound> <on|off|auto> <logging level>")
            logg("")
        End If

        logg("MaxPing=" & MaxNNPing)

        'extract the required parameters

        timeout = Val(arg(3))
        ' A missing or non-numeric third argument gives 0, which falls back to 120 ms.
        If timeout = 0 Then timeout = 120
        debugwindow("Timeout=" & timeout)

        hwnd = Val(arg(1))                      'Sender's window handle
        debugwindow("Sender hwnd=" & hwnd)

        'define table structure
        table = New DataTable()
        For i As Integer = 1 To 9
            Dim datarow = table.NewRow
            table.Rows.Add(datarow)
        Next
        'send current table to datagridview

        DataGridView1.DataSource = table
        DataGridView1.Columns(0).Width = 100
        DataGridView1.Columns(1).Width = 100
        DataGridView1.Columns(2).Width = 200
        DataGridView1.Columns(3).Width = 40

        DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        If Len(arg(9)) > 0 Then ping_interval = Val(arg(9))


        send_message("nnping alive hwnd " & Str(hwnd), hwnd)

        ' The command line runs as a ping request only with 7 to 9 arguments. This comes after
        ' timeout, hwnd and ping_interval are read, because WM_Receive can call argextract, which
        ' overwrites arg() and argn.
        Dim a As String
        If argn = 7 Or argn = 8 Or argn = 9 Then
            a = "ping " & Command()
            WM_Receive(a)
        End If

        ' WM_Receive may already have enabled Timer1, but no tick runs before Load returns, so
        ' this interval applies from the first tick.
        Timer1.Interval = ping_interval

    End Sub

    Public Sub debugwindow(ByVal s As String)
        ' pingthread calls this from worker threads, so the call is marshalled to the UI thread
        ' and waits for it.
        If Me.InvokeRequired Then
            Dim d As New loggCallback(AddressOf debugwindow)
            Me.Invoke(d, New Object() {s})
        Else
            If DebugForm.list.Items.Count > 30000 Then
                DebugForm.list.Items.Clear()
            End If

            DebugForm.list.SelectedIndex = -1
            DebugForm.list.Items.Add(s)
            DebugForm.list.SelectedIndex = DebugForm.list.Items.Count - 1
        End If

    End Sub

    Public Function playwav(ByVal soundname As String) As Long
        ' SND_ASYNC returns at once, SND_NODEFAULT plays nothing when the file cannot be played,
        ' and with SND_NOSTOP a request made while another sound is playing is not played.
        wflags = SND_ASYNC Or SND_NODEFAULT Or SND_NOSTOP       'play doesn't keep running if there is something else to do

        Dim a As String

        ' A colon as second character or a leading backslash is taken as an absolute path;
        ' anything else is looked up in the application's base directory. A missing file only logs
        ' to the debug window and returns 1.
        If Mid(soundname, 2, 1) = ":" Or Strings.Left(soundname, 1) = "\" Then
            a = soundname
        Else
            a = AppDomain.CurrentDomain.BaseDirectory + soundname
        End If

        If My.Computer.FileSystem.FileExists(a) = True Then
            playwav = sndPlaySound(a, wflags)
        Else
            debugwindow("Error in playwav(): " & a & " does not exist")
            playwav = 1
        End If

    End Function

    ''' <summary>
    ''' Timer1 stays off for the whole tick so the DoEvents calls cannot start a nested tick, and
    ''' the next interval counts from the end of this one.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '
        '      
        'Note, to meet the logic state diagram specification, the logic that sets the icon state is decided
        'now but implemented at the end of this process.
        '

        Timer1.Enabled = False
        options.DontFragment = True

        'Initialize the buffer with Dummy Data.
        Dim message As String = "Network Notepad Ping Packet 1234"
        ' Every echo carries the same 32 ASCII bytes.
        pingbuffer = System.Text.Encoding.ASCII.GetBytes(message)


        'let's go into loop and send ping to every concerning ip address
        For k As Integer = 1 To node_count
            Application.DoEvents()
            ' A node whose previous Send is still running, as when the timeout exceeds the
            ' interval, gets no second thread; pingthread clears lock(k) when it finishes.
            If lock(k) = False Then
                lock(k) = True
                'if currently ping is in progress os end ping will not be carried out in that case
                trd = New Thread(AddressOf pingthread)
                trd.IsBackground = True
                trd.Start(k)
            End If
        Next

        ' Red wins over yellow and yellow over green; any node with no result yet leaves the icon
        ' unchanged. A node whose counter is strictly between 0 and the mark counts as yellow even
        ' if its last result failed. These statuses come from pings finished in earlier ticks,
        ' since the threads just started are still running.
        Dim newstate_global As Integer = -1
        'set newstate_global to the most significant state 
        For k As Integer = 1 To node_count
            If node_table(k).status = -1 Then
                newstate_global = -1
                Exit For
            ElseIf node_table(k).retry_counter < node_table(k).high_water_mark And node_table(k).retry_counter > 0 Then
                If newstate_global <= 0 Then
                    newstate_global = 1
                End If
            ElseIf node_table(k).status > 0 Then
                If newstate_global <= 1 Then
                    newstate_global = 2
                End If
            ElseIf node_table(k).status = 0 AndAlso newstate_global < 0 Then
                newstate_global = 0
            End If
        Next k
        Select Case newstate_global
            Case -1                                         'initial state
                'don't change the inbound state.
            Case 0                                          'all up
                Me.Icon = My.Resources.bboxgreen
            Case 1                                          'erratic
                Me.Icon = My.Resources.bboxyellow
            Case 2                                          'down
                Me.Icon = My.Resources.bboxred
        End Select

        Application.DoEvents()
        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Runs on its own background thread per node; j is the 1-based slot and row j - 1 of the grid.
    ''' Each thread writes only its own index of newstate, reply and lock.
    ''' </summary>
    Public Sub pingthread(ByVal param As Object)
        'Note: this function is re-entrant

        Dim ping_sender As Ping = New Ping()            ' Create an instance of Ping.
        Dim a As String
        Dim b As Integer
        Dim local_log As String
        Dim log_result As String
        Dim j As Integer                                'work(user's)table index

        local_log = DateTime.Now.ToString
        b = -1

        Dim wav As String = ""

        'Call ping sender with provided parapeters and get the status of inquired computer.
        j = param

        a = node_table(j).ip_address

        Try
            reply(j) = ping_sender.Send(node_table(j).ip_address, timeout, pingbuffer, options)
            newstate(j) = reply(j).Status
        Catch
            debugwindow("Pingsender.send failed with exception.")
            ' lookup_state reports 999 as a name resolution failure; being non-zero, it counts as
            ' a failed ping.
            newstate(j) = 999
        End Try
        ping_sender.Dispose()

        ' If the slot was removed or refilled while Send was blocking, ip_address no longer
        ' matches and the result is dropped, so it cannot land on another node's row. lock(j) is
        ' still released below.
        If a = node_table(j).ip_address Then
            Dim tempstring As String
            If newstate(j) = 0 Then                 'found a good node. UP. update result.
                ' The Status cell is a history with one character per ping, "!" for success and
                ' "." for failure, trimmed to the latest 60.
                tempstring = GetCell(DataGridView1, j - 1, 2) & "!"
                SetCell(DataGridView1, j - 1, 3, reply(j).RoundtripTime.ToString & "ms")
                node_table(j).reply_address = reply(j).Address.ToString

            Else
                tempstring = GetCell(DataGridView1, j - 1, 2) & "."
                SetCell(DataGridView1, j - 1, 3, "--ms")
                node_table(j).reply_address = ""
            End If
            If Len(tempstring) > 60 Then
                tempstring = Microsoft.VisualBasic.Right$(tempstring, 60)
            End If
            SetCell(DataGridView1, j - 1, 2, tempstring)
            If node_table(j).reply_address <> "" Then
                SetCell(DataGridView1, j - 1, 1, node_table(j).reply_address)
            End If

            log_result = lookup_state(newstate(j))                       'create translation of the present status for logging purposes.

            If node_table(j).status <> newstate(j) Then
                debugwindow("node_table(" & j & ")=" & node_table(j).status.ToString)
                debugwindow("newstate(" & j & ")=" & newstate(j).ToString)
                If node_table(j).status = -1 Then
                    If (logging_level And 1) <> 0 Then
                        logg(local_log & ". Node " & node_table(j).ip_address & " initial state is" & log_result & ".")
                    End If
                Else
                    If (logging_level And 2) <> 0 Then
                        logg(local_log & ". Node " & node_table(j).ip_address & " changed state to" & log_result & ".")
                    End If
                End If
            End If

            ' The first result jumps straight to the matching end of the scale with
            ' last_notified_state agreeing, so it is always reported through b but plays no sound.
            If node_table(j).status = -1 Then                                'beginning condition. Assume fully UP
                If newstate(j) = 0 Then
                    node_table(j).last_notified_state = 100
                    node_table(j).retry_counter = node_table(j).high_water_mark
                Else
                    node_table(j).last_notified_state = 0
                    node_table(j).retry_counter = 0
                End If
                b = newstate(j)
            End If

            ' An empty reply address becomes "!" so the Node message below always has a field
            ' between the address and "changed". This happens after the grid update above, so the
            ' grid keeps the last real reply address.
            If node_table(j).reply_address = "" Then
                node_table(j).reply_address = "!"
            End If
            ' Success climbs by up_retries and is clamped at the mark; failure falls by
            ' down_retries and is clamped at zero. Sounds and the up/down log fire only when a
            ' clamp flips last_notified_state between 100 and 0, so a dip that recovers before
            ' reaching zero stays silent. In the 3/5 example, one failure from 15 sends 998 and
            ' the next success returns to 15 and sends 0 without a sound.
            If newstate(j) = 0 Then                         'success
                If node_table(j).retry_counter < node_table(j).high_water_mark Then
                    'When up, a node must get this high to be declared up.
                    node_table(j).retry_counter = node_table(j).retry_counter + node_table(j).up_retries
                    If node_table(j).retry_counter >= node_table(j).high_water_mark Then
                        node_table(j).retry_counter = node_table(j).high_water_mark      'clamp at high_water_mark
                        If node_table(j).last_notified_state = 0 Then
                            node_table(j).last_notified_state = 100
                            wav = node_table(j).up_wav
                            If (logging_level And 4) <> 0 Then
                                logg(local_log & ". Node " & node_table(j).ip_address & " is up.")
                            End If

                        End If
                        b = 0
                        debugwindow("+message=" & b)                        'node is up. accept test as a success
                    Else
                        b = 998                                             'node has counted up, but has not yet reached high_water_mark
                        debugwindow("+message=" & b)
                    End If
                End If
            Else
                If node_table(j).retry_counter > 0 Then                         'only act on down states when retry count non-zero.
                    'When down, a node must get this low to be notified
                    node_table(j).retry_counter = node_table(j).retry_counter - node_table(j).down_retries
                    If node_table(j).retry_counter <= 0 Then
                        node_table(j).retry_counter = 0                         'clamp at zero
                        If node_table(j).last_notified_state <> 0 Then
                            b = newstate(j)
                            debugwindow("-message=" & b)                        'return failure message state   
                        Else
                            b = -1
                        End If

                        If node_table(j).last_notified_state = 100 Then         'announce node is down on backing off from up state.
                            node_table(j).last_notified_state = 0
                            wav = node_table(j).down_wav
                            If (logging_level And 4) <> 0 Then
                                logg(local_log & ". Node " & node_table(j).ip_address & " is " & log_result)
                            End If
                        End If
                    Else
                        b = 998                                                 'still above low_water_mark.
                        debugwindow("-message=" & b)
                    End If
                End If
            End If

            ' b is -1 for nothing to report, 0 for up, 998 while counting toward either end, and
            ' otherwise the raw IPStatus value or 999. A node resting at the mark on success, or
            ' at zero on failure, sends nothing.
            If b <> -1 Then
                debugwindow("Calling sendmessage()")
                send_message("Node " & node_table(j).ip_address & " " & node_table(j).reply_address & " changed state to " & b.ToString, node_table(j).hwnd)
            End If

            If wav <> "" Then
                debugwindow("Playing wav file")
                playwav(wav)
            End If

            ' Saved last, because the -1 and change checks above need the previous value.
            node_table(j).status = newstate(j)              'save the new state for use next time through

        End If
        lock(j) = False
    End Sub

    Public Function lookup_state(ByRef state As Integer) As String
        Select Case state
            Case IPStatus.Success
                lookup_state = " up"
            Case IPStatus.TimedOut
                lookup_state = " down. Request Timed Out"
            Case 11001
                lookup_state = " down. Buffer Too Small"
            Case IPStatus.DestinationNetworkUnreachable
                lookup_state = " down. Destination Net Unreachable"
            Case IPStatus.DestinationHostUnreachable
                lookup_state = " down. Destination Host Unreachable"
            Case IPStatus.DestinationProtocolUnreachable
                lookup_state = " down. Destination Protocol Unreachable"
            Case IPStatus.DestinationPortUnreachable
                lookup_state = " down. Destination Port Unreachable"
            Case IPStatus.NoResources
                lookup_state = " down. No Resources"
            Case IPStatus.BadOption
                lookup_state = " down. Bad Option"
            Case IPStatus.HardwareError
                lookup_state = " down. Hardware Error"
            Case IPStatus.PacketTooBig
                lookup_state = " down. Packet Too Big"
            Case 11011
                lookup_state = " down. Bad Request"
            Case IPStatus.BadRoute
                lookup_state = " down. Bad Route"
            Case IPStatus.TtlExpired
                lookup_state = " down. TimeToLive Expired Transit"
            Case IPStatus.TtlReassemblyTimeExceeded
                lookup_state = " down. TimeToLive Expired Reassembly"
            Case IPStatus.ParameterProblem
                lookup_state = " down. Parameter Problem"
            Case IPStatus.SourceQuench
                lookup_state = " down. Source Quench"
            Case 11017
                lookup_state = " down. Option Too Big"
            Case IPStatus.BadDestination
                lookup_state = " down. Bad Destination"
            Case 11032
                lookup_state = " down. Negotiating IPSEC"
            Case 11050
                lookup_state = " down. General Failure"
            Case Else
                If state = 999 Then
                    lookup_state = " down. Name Resolution Failed"
                Else
                    lookup_state = " down. Error " & state.ToString
                End If
        End Select

    End Function

    ''' <summary>
    ''' Fills the shared arg() from index 1 and sets argn. A token opening with a quote runs to the
    ''' next quote and keeps both quote marks; with no closing quote it takes the rest. With a space
    ''' separator runs of spaces count as one; with any other separator empty tokens are kept, so
    ''' "a;;b" gives 3 arguments, while "a;b;" gives 2. Entries past argn are blanked.
    ''' </summary>
    Public Sub argextract(ByVal remaining As String, ByVal seperater As String)
        '
        ' Remaining is the string to be parsed. 
        'When seperater is an empty string, then a white space must be skipped with
        'if a series of white spaces are encountered, then they nust be processed
        'as a continuous stream so that the number of arguments returned is as least as
        'small as possible.
        'Each call to this routine uses memory from the previous called. Thus, callers
        'who call more than once in succession must copy the argument as they go.
        'The global array arg() is used to hold the argument list. The global variable
        'argn holds the number of arguements.


        Dim n As Integer

        n = 1
        Do
            If seperater = " " Then remaining = Trim$(remaining)  'This will suppress continuous white spaces

            If Strings.Left(remaining, 1) = """" Then                  'test for embedded quote marks
                If InStr(2, remaining, Chr(34)) = 0 Then        'is there an ending quote?
                    arg(n) = remaining
                    remaining = ""
                    n = n + 1
                Else
                    arg(n) = Strings.Left(remaining, InStr(2, remaining, Chr(34)))
                    n = n + 1
                    If InStr(2, remaining, Chr(34)) < Len(remaining) Then
                        remaining = Mid$(remaining, InStr(2, remaining, Chr(34)) + 1)
                    Else
                        remaining = ""
                    End If
                End If
            Else
                'not quoted case
                If InStr(remaining, seperater) > 0 Then
                    arg(n) = Strings.Left(remaining, InStr(remaining, seperater) - 1) 'get parameter
                    n = n + 1
                    remaining = Mid$(remaining, InStr(remaining, seperater) + 1)
                Else
                    'last parameter
                    If Len(remaining) > 0 Then
                        arg(n) = remaining
                        remaining = ""
                        n = n + 1
                    End If
                End If
            End If
            If n > UBound(arg) Then
                ReDim Preserve arg(UBound(arg) + 10)                   'extend the size of arg()
            End If
        Loop Until Len(remaining) = 0
        arg(n) = remaining
        If remaining = "" Then
            argn = n - 1                             'insists the last argument was a terminating ";"
        Else
            argn = n
        End If
        For n = argn + 1 To UBound(arg)
            arg(n) = ""
        Next n
    End Sub

    ''' <summary>
    ''' Same rules as argextract but into the caller's array, which needs room up to index 32
    ''' because entries up to 32 are blanked. Unlike argextract, empty or blank input still yields
    ''' one empty argument, and past 32 arguments the array grows one entry at a time.
    ''' </summary>
    Public Sub local_argextract(ByVal remaining As String, ByVal seperater As String, ByRef external_arg() As String, _
                       ByRef external_argn As Integer)
        'returns arguments in an arbitrary length buffer whose size is declared by the caller.
        Dim n As Integer

        n = 1
        Do
            If seperater = " " Then remaining = Trim$(remaining)  'This will suppress continuous white spaces

            If Strings.Left(remaining, 1) = """" Then                  'test for embedded quote marks
                If InStr(2, remaining, Chr(34)) = 0 Then        'is there an ending quote?
                    external_arg(n) = remaining
                    remaining = ""
                    n = n + 1
                Else
                    external_arg(n) = Strings.Left(remaining, InStr(2, remaining, Chr(34)))
                    n = n + 1
                    If InStr(2, remaining, Chr(34)) < Len(remaining) Then
                        remaining = Mid$(remaining, InStr(2, remaining, Chr(34)) + 1)
                    Else
                        remaining = ""
                    End If
                End If
            Else
                'not quoted case
                If InStr(remaining, seperater) > 0 Then
                    external_arg(n) = Strings.Left(remaining, InStr(remaining, seperater) - 1) 'get parameter
                    n = n + 1
                    remaining = Mid$(remaining, InStr(remaining, seperater) + 1)
                Else
                    'last parameter
                    external_arg(n) = remaining
                    remaining = ""
                    n = n + 1
                End If
            End If
            If n > 32 Then
                ReDim Preserve external_arg(n)                   'extend the size of arg()
            End If
        Loop Until Len(remaining) = 0
        external_arg(n) = remaining
        If remaining = "" Then
            external_argn = n - 1                             'insists the last argument was a terminating ";"
        Else
            external_argn = n
        End If
        'empty out the unused part of the array

        For n = external_argn + 1 To 32
            external_arg(n) = ""
        Next n

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Callable from any thread. Past 30000 lines the list is emptied and starts over.
    ''' </summary>
    Public Sub logg(ByVal s As String)
        If Me.lst_logg.InvokeRequired Then
            Dim d As New loggCallback(AddressOf logg)
            Me.Invoke(d, New Object() {s})
        Else
            If Me.lst_logg.Items.Count > 30000 Then
                Me.lst_logg.Items.Clear()
            End If

            ' Clearing with -1 first leaves only the newest line selected in this multi-select
            ' list, which also scrolls it into view.
            Me.lst_logg.SelectedIndex = -1
            Me.lst_logg.Items.Add(s)
            Me.lst_logg.SelectedIndex = Me.lst_logg.Items.Count - 1
        End If
    End Sub

    Private Sub lst_logg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lst_logg.KeyPress
        Dim str As Object
        Dim result As New StringBuilder()
        ' Character 3 is Ctrl+C: the selected lines are copied, each ending in CR LF, and the
        ' selection is then cleared.
        If Asc(e.KeyChar) = 3 Then
            For Each str In lst_logg.SelectedItems
                result.Append(DirectCast(str, String))
                result.Append(Chr(13))
                result.Append(Chr(10))
            Next
            Clipboard.Clear()
            If result.Length > 0 Then
                Clipboard.SetText(result.ToString)
            End If
            lst_logg.SelectedItems.Clear()

        End If
    End Sub

    ''' <summary>
    ''' Drops a leading quote and everything from the next quote on: "up.wav" with or without the
    ''' closing quote gives up.wav. Unquoted text is returned unchanged.
    ''' </summary>
    Public Function quote_strip(ByVal thestring As String) As String
        If Strings.Left(thestring, 1) = Chr(34) Then
            If InStr(Mid(thestring, 2), Chr(34)) > 0 Then
                quote_strip = Mid(thestring, 2, InStr(2, thestring, Chr(34)) - 2)
            Else
                quote_strip = Mid(thestring, 2)
            End If
        Else
            quote_strip = thestring
        End If
    End Function

    Private WithEvents BS As New BuildString
    Private logging_level As Integer = 5
    Private ping_interval As Integer = 1000


    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'process ipc traffic here
        'Select the type of message that we are getting
        'in this window
        Select Case m.Msg
            ' WM_Receive handles BS.StringOK for strings arriving under this message number, the
            ' same 1024 that send_message passes to SendStringpublic. Everything else goes to the
            ' base handler.
            Case 1024
                '****** We recieved a String ********
                BS.ReceiveChar(m.LParam)

            Case Else
                'Default Execute a WndProc
                MyBase.WndProc(m)
        End Select


    End Sub


End Class
