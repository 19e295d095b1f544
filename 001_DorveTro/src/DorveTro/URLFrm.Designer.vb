Namespace DorveTro
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class URLFrm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.URLTxt = New System.Windows.Forms.TextBox()
        Me.CopyBtn = New System.Windows.Forms.Button()
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.MsgLbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'URLTxt
        '
        Me.URLTxt.Location = New System.Drawing.Point(12, 31)
        Me.URLTxt.Multiline = True
        Me.URLTxt.Name = "URLTxt"
        Me.URLTxt.Size = New System.Drawing.Size(733, 58)
        Me.URLTxt.TabIndex = 0
        '
        'CopyBtn
        '
        Me.CopyBtn.Location = New System.Drawing.Point(528, 106)
        Me.CopyBtn.Name = "CopyBtn"
        Me.CopyBtn.Size = New System.Drawing.Size(136, 23)
        Me.CopyBtn.TabIndex = 1
        Me.CopyBtn.Text = "copy"
        Me.CopyBtn.UseVisualStyleBackColor = True
        '
        'OKBtn
        '
        Me.OKBtn.Location = New System.Drawing.Point(670, 106)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 2
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'MsgLbl
        '
        Me.MsgLbl.AutoSize = True
        Me.MsgLbl.Location = New System.Drawing.Point(17, 8)
        Me.MsgLbl.Name = "MsgLbl"
        Me.MsgLbl.Size = New System.Drawing.Size(41, 13)
        Me.MsgLbl.TabIndex = 3
        Me.MsgLbl.Text = "MsgLbl"
        '
        'URLFrm
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(749, 142)
        Me.Controls.Add(Me.MsgLbl)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.CopyBtn)
        Me.Controls.Add(Me.URLTxt)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "URLFrm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "URLFrm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents URLTxt As System.Windows.Forms.TextBox
    Friend WithEvents CopyBtn As System.Windows.Forms.Button
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents MsgLbl As System.Windows.Forms.Label
End Class
End Namespace
