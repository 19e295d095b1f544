Imports System.Text
''' <summary>
''' This carries a string between windows as WM_USER messages, one character code in lParam
''' per message, ended by a message whose lParam is 0.
''' </summary>
Public Class BuildString
    Private Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" _
(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Event StringOK(ByVal text As String)
    Dim received As New StringBuilder

    ''' <summary>
    ''' Called once for each received message. Code 0 ends the string and raises StringOK with it.
    ''' </summary>
    Public Sub ReceiveChar(ByVal lParam As IntPtr)
        Dim text As String
        If lParam.ToInt32 = 0 Then
            text = received.ToString
            received.Length = 0
            RaiseEvent StringOK(text)
        Else
            received.Append(ChrW(lParam.ToInt32))
        End If
    End Sub

    ''' <summary>
    ''' Posts text to hwnd one character a message, then the 0 that ends it, and returns the
    ''' result of the last PostMessage. Strings sent from several threads are not interleaved.
    ''' </summary>
    Public Function SendStringPublic(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal text As String) As Integer
        Dim ch As Char
        SyncLock Me
            For Each ch In text
                PostMessage(hwnd, wMsg, wParam, AscW(ch))
            Next
            Return PostMessage(hwnd, wMsg, wParam, 0)
        End SyncLock
    End Function
End Class
