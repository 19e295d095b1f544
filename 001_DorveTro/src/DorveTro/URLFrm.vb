' A dialog that shows a message with an editable URL and lets the user copy that URL to the
' clipboard; the URL, Title and Message properties map directly onto its controls and caption.
Namespace DorveTro
Public Class URLFrm

	Private Sub OKBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKBtn.Click
		' Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
		Me.DialogResult = Windows.Forms.DialogResult.OK
	End Sub

	Public Property URL() As String
		Get
			Return Me.URLTxt.Text
		End Get
		Set(ByVal value As String)
			Me.URLTxt.Text = value
		End Set
	End Property

	Public Property Title() As String
		Get
			' Title is the window caption itself, not a separate label.
			Return Me.Text
		End Get
		Set(ByVal value As String)
			Me.Text = value
		End Set
	End Property

	Public Property Message() As String
		Get
			Return Me.MsgLbl.Text
		End Get
		Set(ByVal value As String)
			Me.MsgLbl.Text = value
		End Set
	End Property

	Private Sub URLFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		' The copy button's caption is localised from resources at load time.
		Me.CopyBtn.Text = LoadResstring(59)
	End Sub

	Private Sub CopyBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyBtn.Click
		' Clipboard.SetText throws on empty text, so an empty URL copies nothing.
		If URLTxt.Text <> "" Then
			Clipboard.SetText(URLTxt.Text)
		End If
	End Sub
End Class
End Namespace
