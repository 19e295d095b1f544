Namespace DorveTro
Partial Public Class PasswordDialogBox
    Inherits Form

    Private _Password As String

    Public expected_password As String
    Public expo_delay As Integer

    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set(ByVal value As String)
            Me._Password = value
        End Set
    End Property


    Public Sub New(ByVal p As String)

        ' Create and initialize the Password box, its label and the OK and Cancel buttons.
        ' Recall that startup focus automatically goes to
        ' the first control added to the form.

        Me.tbPassword = New TextBox()
        tbPassword.PasswordChar = "*"c

        Me.tbPassword.Parent = Me

        Me.Label1 = New Label()

        Me.Label1.Parent = Me

        Me.okButton = New Button()
        okButton.Text = "OK"

        Me.okButton.Parent = Me

        Me.cancelButton = New Button()
        cancelButton.Text = "Cancel"

        Me.cancelButton.Parent = Me

        ' Base delay in milliseconds. It is doubled before each sleep, so successive failures wait
        ' 200, 400, 800 ms and so on.
        Me.expo_delay = 100
        Me.expected_password = p

        ' Make the form non-resizable and unmaximizable.
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow

        ' Set the form size and title.
        Me.Size = New Size(200, 150)

        Me.Text = "LicManPasswordVerify"

        ' Set the form StartPosition.
        Me.StartPosition = FormStartPosition.CenterScreen

        ' Make the OK button the AcceptButton.
        Me.AcceptButton = Me.okButton

        ' Position the Password box, its label and the buttons.

        Me.tbPassword.Left = (Me.ClientRectangle.Width \ 2) - (Me.tbPassword.ClientRectangle.Width \ 2)
        ' The box's bottom edge sits on the vertical middle of the client area, leaving room above
        ' for the label.
        Me.tbPassword.Top = (Me.ClientRectangle.Height \ 2) - Me.tbPassword.ClientRectangle.Height

        ' AutoSize must be on before the text is set, so the width used for centering fits
        ' "Code:".
        Me.Label1.AutoSize = True
        Me.Label1.Text = "Code:"
        Me.Label1.Left = (Me.ClientRectangle.Width \ 2) - (Me.Label1.ClientRectangle.Width \ 2)
        Me.Label1.Top = Me.tbPassword.Top - Me.Label1.Height

        Me.okButton.Left = 5
        Me.okButton.Top = Me.ClientRectangle.Height - 5 - Me.cancelButton.Height

        Me.cancelButton.Left = Me.ClientRectangle.Width - 5 - Me.okButton.ClientRectangle.Width
        Me.cancelButton.Top = Me.ClientRectangle.Height - 5 - Me.okButton.Height

    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods")> _
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click

        ' Check the password.

        If tbPassword.Text = Me.expected_password Then

            ' The password was correct.
            ' Set the dialog's result value.
            Me.DialogResult = DialogResult.OK
        Else

            ' The password was incorrect.
            ' Double the delay, reset the Input textbox and Focus on it.
            Me.expo_delay *= 2
            ' Selecting the wrong entry lets the next keystrokes replace it.
            tbPassword.SelectAll()
            tbPassword.Focus()
            Beep()
            Dim OldCursor As Cursor
            ' Kept so the cursor can be restored once the wait ends.
            OldCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor

            ' Runs on the UI thread, so the dialog stops responding for the whole wait.
            System.Threading.Thread.Sleep(Me.expo_delay)
            Me.Cursor = OldCursor
        End If

    End Sub

    Private Sub cancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cancelButton.Click
        ' Setting DialogResult on a modal form closes it, and ShowDialog returns Cancel.
        Me.DialogResult = DialogResult.Cancel
    End Sub


End Class
End Namespace
