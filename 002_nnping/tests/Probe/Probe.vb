' Test helper: runs NNPing's own start (My.Application with NNPingFrm as the main form) with this
' process's command line, and every 200 ms writes what its windows show to the file named by
' NNPING_PROBE. Lines in that file name + ".cmd" press Ctrl+C in a list (with all or no lines
' selected) or the debug window's Clear.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Module Probe
    ''' <summary>
    ''' Holds the icon colour history, which grows across ticks.
    ''' </summary>
    Dim icons As String = ""
    ''' <summary>
    ''' Holds the last clipboard text, which is reported again on every tick until another command
    ''' runs.
    ''' </summary>
    Dim clip As String = ""

    <STAThread()> _
    Sub Main(ByVal args As String())
        ' Fires first after 500 ms and then every 200 ms, on a pool thread.
        Dim timer As New System.Threading.Timer(AddressOf Tick, Nothing, 500, 200)
        ' Runs NNPing's own entry point with this process's arguments on this STA thread, blocking
        ' until the application ends.
        GetType(NNPingFrm).Assembly.EntryPoint.Invoke(Nothing, New Object() {args})
    End Sub

    Private Sub Tick(ByVal state As Object)
        Dim form As Form = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is NNPingFrm Then form = f
        Next
        ' Dump touches controls, so it is marshalled to the form's thread; nothing is written
        ' before an NNPingFrm is open.
        If form IsNot Nothing Then form.BeginInvoke(New MethodInvoker(AddressOf Dump))
    End Sub

    Private Function Find(ByVal name As String) As Form
        For Each f As Form In Application.OpenForms
            If f.Name = name Then Return f
        Next
        Return Nothing
    End Function

    Private Sub PressCtrlC(ByVal list As ListBox, Optional ByVal selectAll As Boolean = True)
        For i As Integer = 0 To list.Items.Count - 1
            list.SetSelected(i, selectAll)
        Next
        ' Calls the protected OnKeyPress with Chr(3), the character Ctrl+C types, so the list's
        ' KeyPress handling runs as if the key were pressed.
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, New Object() {New KeyPressEventArgs(Chr(3))})
    End Sub

    Private Sub Dump()
        Dim path As String = Environment.GetEnvironmentVariable("NNPING_PROBE")
        Dim main As Form = Find("NNPingFrm")
        Dim debug As Form = Find("DebugForm")
        Dim out As New List(Of String)
        ' Commands run before the snapshot so the dump shows their effect, and the file is deleted
        ' so each command runs once.
        If File.Exists(path & ".cmd") Then
            For Each command As String In File.ReadAllLines(path & ".cmd")
                Select Case command
                    Case "copylog" : PressCtrlC(CType(main.Controls("LoggLst"), ListBox))
                    Case "copydebug" : PressCtrlC(CType(debug.Controls("List"), ListBox))
                    Case "copynothing"
                        PressCtrlC(CType(debug.Controls("List"), ListBox), False)
                        PressCtrlC(CType(main.Controls("LoggLst"), ListBox), False)
                    Case "clear" : CType(debug.Controls("ClearBtn"), Button).PerformClick()
                End Select
            Next
            File.Delete(path & ".cmd")
            ' CRLF is replaced so multi-line clipboard text stays on one line of the file.
            clip = Clipboard.GetText().Replace(vbCrLf, "<CRLF>")
        End If
        out.Add("clip:" & clip)
        For Each item As Object In CType(main.Controls("LoggLst"), ListBox).Items
            out.Add("log:" & CStr(item))
        Next
        For Each row As DataGridViewRow In CType(main.Controls("DataGridView1"), DataGridView).Rows
            ' Rows with an empty first cell are left out.
            If CStr(row.Cells(0).Value) <> "" Then
                out.Add("row:" & row.Cells(0).Value & "|" & row.Cells(1).Value & "|" & row.Cells(2).Value & "|" & row.Cells(3).Value)
            End If
        Next
        Dim colour As Color = main.Icon.ToBitmap().GetPixel(8, 8)
        ' Adds a name only when it differs from the last one; red, red, green gives " ffff0000
        ' ff00ff00".
        If Not icons.EndsWith(colour.Name) Then icons &= " " & colour.Name
        out.Add("icons:" & icons)
        If debug IsNot Nothing AndAlso debug.Visible Then
            ' This marker separates a visible debug window with an empty list from a hidden one.
            out.Add("debugform")
            For Each item As Object In CType(debug.Controls("List"), ListBox).Items
                out.Add("debug:" & CStr(item))
            Next
        End If
        ' Writing to .tmp and then moving it means a reader sees either the whole new file or no
        ' file.
        File.WriteAllLines(path & ".tmp", out.ToArray())
        File.Delete(path)
        File.Move(path & ".tmp", path)
    End Sub
End Module
