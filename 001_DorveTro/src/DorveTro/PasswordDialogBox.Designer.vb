Namespace DorveTro
Partial Class PasswordDialogBox
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbPassword As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents okButton As Button
    Friend WithEvents cancelButton As Button

End Class
End Namespace
