' Stand-in for Network Notepad, the host program that starts NNPing and drives it over window
' messages. It starts nnping.exe with its own window handle followed by the arguments it was
' given, prints each string that NNPing sends it on a line of standard output, and sends each
' line read from standard input to the window titled "NNPing" as one string. It ends when NNPing
' ends. NNPING_EXE, when set, names another program to start in nnping.exe's place.
Imports System.IO
Imports System.Threading
Public Class HostFrm
    Inherits Form
    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" _
(ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Const WM_USER As Integer = &H400
    Private WithEvents BS As New BuildString
    Private WithEvents NNPing As Process

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New HostFrm)
    End Sub

    Public Sub New()
        Me.Text = "Network Notepad"
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_USER Then
            BS.ReceiveChar(m.LParam)
            Return
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub BS_StringOK(ByVal text As String) Handles BS.StringOK
        Console.WriteLine(text)
    End Sub

    Private Sub HostFrm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim program As String = Environ("NNPING_EXE")
        Dim reader As New Thread(AddressOf ReadInput)
        If program = "" Then
            program = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "nnping.exe")
        End If
        NNPing = New Process
        NNPing.StartInfo = New ProcessStartInfo(program, Me.Handle.ToString & " " & Command())
        NNPing.StartInfo.UseShellExecute = False
        NNPing.EnableRaisingEvents = True
        NNPing.Start()
        reader.IsBackground = True
        reader.Start()
    End Sub

    Private Sub NNPing_Exited(ByVal sender As Object, ByVal e As EventArgs) Handles NNPing.Exited
        Environment.Exit(0)
    End Sub

    Private Sub ReadInput()
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            BS.SendStringPublic(FindWindow("", "NNPing"), WM_USER, 0, line)
            line = Console.ReadLine()
        Loop
    End Sub
End Class
