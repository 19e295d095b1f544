' Copies the list box's selected entries to the clipboard on Ctrl+C, one per line with CR LF
' endings, and empties the list when the clear button is pressed.
Imports System.Text

Public Class DebugForm

    Private Sub List_KeyPress(sender As Object, e As KeyPressEventArgs) Handles List.KeyPress
        Dim str As Object
        Dim sbClipboard As New StringBuilder

        ' Ctrl+C reaches KeyPress as character code 3.
        If Asc(e.KeyChar) = 3 Then
            For Each str In List.SelectedItems
                sbClipboard.Append(CStr(str))
                sbClipboard.Append(ControlChars.Cr)
                sbClipboard.Append(ControlChars.Lf)
            Next

            ' Clearing first means an empty selection leaves the clipboard empty; SetText rejects
            ' an empty string, hence the length check.
            Clipboard.Clear()
            If sbClipboard.Length > 0 Then
                Clipboard.SetText(sbClipboard.ToString())
            End If
            List.SelectedItems.Clear()
        End If
    End Sub

    Private Sub ClearBtn_Click(sender As Object, e As EventArgs) Handles ClearBtn.Click
        List.Items.Clear()
    End Sub
End Class
