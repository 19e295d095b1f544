Namespace DorveTro
Public Class SelectLicenseToTransfer

    ''' <summary>
    ''' Offers the installed licence files that the licence manager lists in File1_lst.
    ''' </summary>
    Private Sub SelectLicenseToTransfer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Licence_lst.Items.Clear()
        For Each licence_file As Object In My.Forms.LicenseMgrForm.File1_lst.Items
            Licence_lst.Items.Add(licence_file)
        Next
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' OK goes on only with a licence picked.
        If Licence_lst.SelectedIndex >= 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
End Class
End Namespace
