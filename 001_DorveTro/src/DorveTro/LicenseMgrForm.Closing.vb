' Saves the license manager's entries to application settings when the form closes, and frees
' designer-created components when the form is disposed.
Namespace DorveTro
Partial Public Class LicenseMgrForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Sub LicenseMgrForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' The key and company name are saved every time, whether or not the remember box is
        ' ticked.
        SaveSetting(APP_COMPANY, APP_NAME, "Lk", Me.txtLk.Text)

        SaveSetting(APP_COMPANY, APP_NAME, "CompanyName", Me.txtCompanyName.Text)

        ' The checkbox state is stored as the text "True" or "False".
        If Me.chkRemember.Checked Then
            SaveSetting(APP_COMPANY, APP_NAME, "Remember", "True")
        Else
            SaveSetting(APP_COMPANY, APP_NAME, "Remember", "False")
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try

            ' Components are released only on explicit disposal, and the Finally block still runs
            ' base disposal if that throws.
            If (disposing) Then
                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
