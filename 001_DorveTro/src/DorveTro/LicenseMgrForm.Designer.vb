Namespace DorveTro
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseMgrForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseMgrForm))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menu_file = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_install_lic = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_open_folder = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransferLicenseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReactivateLicenseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_about = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.order_multiple_lbl = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CopyHIDBtn = New System.Windows.Forms.Button()
        Me.File1_lst = New System.Windows.Forms.ListBox()
        Me.auto_update_dis_chk = New System.Windows.Forms.CheckBox()
        Me.lic_opt_lbl = New System.Windows.Forms.Label()
        Me.SaveBtn = New System.Windows.Forms.Button()
        Me.CopyAllBtn = New System.Windows.Forms.Button()
        Me.hardware_id_txt = New System.Windows.Forms.TextBox()
        Me.hid_lbl = New System.Windows.Forms.Label()
        Me.Orgname_txt = New System.Windows.Forms.TextBox()
        Me.org_name_lbl = New System.Windows.Forms.Label()
        Me.username_txt = New System.Windows.Forms.TextBox()
        Me.user_name_lbl = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.SerLbl = New System.Windows.Forms.Label()
        Me.StatusLbl = New System.Windows.Forms.Label()
        Me.BuyNowBtn = New System.Windows.Forms.Button()
        Me.LinkLbl = New System.Windows.Forms.LinkLabel()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_file})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(6, 1, 0, 1)
        Me.MenuStrip1.Size = New System.Drawing.Size(472, 24)
        Me.MenuStrip1.TabIndex = 9
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'menu_file
        '
        Me.menu_file.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_install_lic, Me.menu_open_folder, Me.TransferLicenseToolStripMenuItem, Me.ReactivateLicenseToolStripMenuItem, Me.menu_about, Me.menu_exit})
        Me.menu_file.Name = "menu_file"
        Me.menu_file.Size = New System.Drawing.Size(37, 22)
        Me.menu_file.Text = "File"
        '
        'menu_install_lic
        '
        Me.menu_install_lic.Name = "menu_install_lic"
        Me.menu_install_lic.Size = New System.Drawing.Size(236, 22)
        Me.menu_install_lic.Text = "Install License"
        '
        'menu_open_folder
        '
        Me.menu_open_folder.Name = "menu_open_folder"
        Me.menu_open_folder.Size = New System.Drawing.Size(236, 22)
        Me.menu_open_folder.Text = "Open License Folder"
        '
        'TransferLicenseToolStripMenuItem
        '
        Me.TransferLicenseToolStripMenuItem.Name = "TransferLicenseToolStripMenuItem"
        Me.TransferLicenseToolStripMenuItem.Size = New System.Drawing.Size(236, 22)
        Me.TransferLicenseToolStripMenuItem.Text = "Transfer License"
        '
        'ReactivateLicenseToolStripMenuItem
        '
        Me.ReactivateLicenseToolStripMenuItem.Enabled = False
        Me.ReactivateLicenseToolStripMenuItem.Name = "ReactivateLicenseToolStripMenuItem"
        Me.ReactivateLicenseToolStripMenuItem.Size = New System.Drawing.Size(236, 22)
        Me.ReactivateLicenseToolStripMenuItem.Text = "Reactivate License"
        '
        'menu_about
        '
        Me.menu_about.Name = "menu_about"
        Me.menu_about.Size = New System.Drawing.Size(236, 22)
        Me.menu_about.Text = "About"
        '
        'menu_exit
        '
        Me.menu_exit.Name = "menu_exit"
        Me.menu_exit.Size = New System.Drawing.Size(236, 22)
        Me.menu_exit.Text = "Exit"
        '
        'order_multiple_lbl
        '
        Me.order_multiple_lbl.AutoSize = True
        Me.order_multiple_lbl.Location = New System.Drawing.Point(50, 330)
        Me.order_multiple_lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.order_multiple_lbl.Name = "order_multiple_lbl"
        Me.order_multiple_lbl.Size = New System.Drawing.Size(218, 13)
        Me.order_multiple_lbl.TabIndex = 10
        Me.order_multiple_lbl.Text = ""
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "File1_lst.Text"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CopyHIDBtn)
        Me.GroupBox1.Controls.Add(Me.File1_lst)
        Me.GroupBox1.Controls.Add(Me.auto_update_dis_chk)
        Me.GroupBox1.Controls.Add(Me.lic_opt_lbl)
        Me.GroupBox1.Controls.Add(Me.SaveBtn)
        Me.GroupBox1.Controls.Add(Me.CopyAllBtn)
        Me.GroupBox1.Controls.Add(Me.hardware_id_txt)
        Me.GroupBox1.Controls.Add(Me.hid_lbl)
        Me.GroupBox1.Controls.Add(Me.Orgname_txt)
        Me.GroupBox1.Controls.Add(Me.org_name_lbl)
        Me.GroupBox1.Controls.Add(Me.username_txt)
        Me.GroupBox1.Controls.Add(Me.user_name_lbl)
        Me.GroupBox1.Location = New System.Drawing.Point(46, 27)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(379, 192)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Registration Information"
        '
        'CopyHIDBtn
        '
        Me.CopyHIDBtn.Location = New System.Drawing.Point(184, 113)
        Me.CopyHIDBtn.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.CopyHIDBtn.Name = "CopyHIDBtn"
        Me.CopyHIDBtn.Size = New System.Drawing.Size(62, 22)
        Me.CopyHIDBtn.TabIndex = 23
        Me.CopyHIDBtn.Text = "Copy"
        Me.CopyHIDBtn.UseVisualStyleBackColor = True
        '
        'File1_lst
        '
        Me.File1_lst.FormattingEnabled = True
        Me.File1_lst.Location = New System.Drawing.Point(284, 134)
        Me.File1_lst.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.File1_lst.Name = "File1_lst"
        Me.File1_lst.Size = New System.Drawing.Size(82, 43)
        Me.File1_lst.TabIndex = 18
        Me.File1_lst.Visible = False
        '
        'auto_update_dis_chk
        '
        Me.auto_update_dis_chk.AutoSize = True
        Me.auto_update_dis_chk.Location = New System.Drawing.Point(8, 160)
        Me.auto_update_dis_chk.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.auto_update_dis_chk.Name = "auto_update_dis_chk"
        Me.auto_update_dis_chk.Size = New System.Drawing.Size(221, 17)
        Me.auto_update_dis_chk.TabIndex = 22
        Me.auto_update_dis_chk.Text = "Disable automatic full license checking"
        Me.auto_update_dis_chk.UseVisualStyleBackColor = True
        '
        'lic_opt_lbl
        '
        Me.lic_opt_lbl.AutoSize = True
        Me.lic_opt_lbl.Location = New System.Drawing.Point(5, 144)
        Me.lic_opt_lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lic_opt_lbl.Name = "lic_opt_lbl"
        Me.lic_opt_lbl.Size = New System.Drawing.Size(86, 13)
        Me.lic_opt_lbl.TabIndex = 21
        Me.lic_opt_lbl.Text = "License Info."
        '
        'SaveBtn
        '
        Me.SaveBtn.Location = New System.Drawing.Point(265, 38)
        Me.SaveBtn.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(101, 22)
        Me.SaveBtn.TabIndex = 20
        Me.SaveBtn.Text = "Save File"
        Me.SaveBtn.UseVisualStyleBackColor = True
        '
        'CopyAllBtn
        '
        Me.CopyAllBtn.Location = New System.Drawing.Point(265, 13)
        Me.CopyAllBtn.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.CopyAllBtn.Name = "CopyAllBtn"
        Me.CopyAllBtn.Size = New System.Drawing.Size(101, 22)
        Me.CopyAllBtn.TabIndex = 18
        Me.CopyAllBtn.Text = "Copy All"
        Me.CopyAllBtn.UseVisualStyleBackColor = True
        '
        'hardware_id_txt
        '
        Me.hardware_id_txt.Location = New System.Drawing.Point(6, 114)
        Me.hardware_id_txt.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.hardware_id_txt.Name = "hardware_id_txt"
        Me.hardware_id_txt.ReadOnly = True
        Me.hardware_id_txt.Size = New System.Drawing.Size(174, 20)
        Me.hardware_id_txt.TabIndex = 16
        '
        'hid_lbl
        '
        Me.hid_lbl.AutoSize = True
        Me.hid_lbl.Location = New System.Drawing.Point(6, 98)
        Me.hid_lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.hid_lbl.Name = "hid_lbl"
        Me.hid_lbl.Size = New System.Drawing.Size(70, 13)
        Me.hid_lbl.TabIndex = 17
        Me.hid_lbl.Text = "Org ID"
        '
        'Orgname_txt
        '
        Me.Orgname_txt.Location = New System.Drawing.Point(6, 75)
        Me.Orgname_txt.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Orgname_txt.Name = "Orgname_txt"
        Me.Orgname_txt.Size = New System.Drawing.Size(360, 20)
        Me.Orgname_txt.TabIndex = 14
        '
        'org_name_lbl
        '
        Me.org_name_lbl.AutoSize = True
        Me.org_name_lbl.Location = New System.Drawing.Point(5, 59)
        Me.org_name_lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.org_name_lbl.Name = "org_name_lbl"
        Me.org_name_lbl.Size = New System.Drawing.Size(146, 13)
        Me.org_name_lbl.TabIndex = 15
        Me.org_name_lbl.Text = ""
        Me.org_name_lbl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'username_txt
        '
        Me.username_txt.Location = New System.Drawing.Point(6, 38)
        Me.username_txt.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.username_txt.Name = "username_txt"
        Me.username_txt.Size = New System.Drawing.Size(174, 20)
        Me.username_txt.TabIndex = 12
        '
        'user_name_lbl
        '
        Me.user_name_lbl.AutoSize = True
        Me.user_name_lbl.Location = New System.Drawing.Point(6, 22)
        Me.user_name_lbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.user_name_lbl.Name = "user_name_lbl"
        Me.user_name_lbl.Size = New System.Drawing.Size(63, 13)
        Me.user_name_lbl.TabIndex = 13
        Me.user_name_lbl.Text = "Organization Name"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.SerLbl)
        Me.GroupBox2.Controls.Add(Me.StatusLbl)
        Me.GroupBox2.Controls.Add(Me.BuyNowBtn)
        Me.GroupBox2.Location = New System.Drawing.Point(46, 224)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBox2.Size = New System.Drawing.Size(379, 100)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "License Information"
        '
        'SerLbl
        '
        Me.SerLbl.AutoSize = True
        Me.SerLbl.Font = New System.Drawing.Font("", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SerLbl.Location = New System.Drawing.Point(9, 88)
        Me.SerLbl.Name = "SerLbl"
        Me.SerLbl.Size = New System.Drawing.Size(47, 9)
        Me.SerLbl.TabIndex = 24
        Me.SerLbl.Text = "Serial #"
        '
        'StatusLbl
        '
        Me.StatusLbl.AutoSize = True
        Me.StatusLbl.Location = New System.Drawing.Point(8, 16)
        Me.StatusLbl.Name = "StatusLbl"
        Me.StatusLbl.Size = New System.Drawing.Size(50, 13)
        Me.StatusLbl.TabIndex = 6
        Me.StatusLbl.Text = "Status"
        '
        'BuyNowBtn
        '
        Me.BuyNowBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BuyNowBtn.Font = New System.Drawing.Font("", 11.25!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BuyNowBtn.ForeColor = System.Drawing.Color.Navy
        Me.BuyNowBtn.Image = CType(resources.GetObject("BuyNowBtn.Image"), System.Drawing.Image)
        Me.BuyNowBtn.Location = New System.Drawing.Point(104, 27)
        Me.BuyNowBtn.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BuyNowBtn.Name = "BuyNowBtn"
        Me.BuyNowBtn.Size = New System.Drawing.Size(174, 52)
        Me.BuyNowBtn.TabIndex = 5
        Me.BuyNowBtn.Text = "Buy Now"
        Me.BuyNowBtn.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BuyNowBtn.UseVisualStyleBackColor = True
        '
        'LinkLbl
        '
        Me.LinkLbl.AutoSize = True
        Me.LinkLbl.Location = New System.Drawing.Point(50, 346)
        Me.LinkLbl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LinkLbl.Name = "LinkLbl"
        Me.LinkLbl.Size = New System.Drawing.Size(376, 13)
        Me.LinkLbl.TabIndex = 17
        Me.LinkLbl.TabStop = True
        Me.LinkLbl.Text = "LinkLabel2"
        '
        'LicenseMgrForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 367)
        Me.Controls.Add(Me.LinkLbl)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.order_multiple_lbl)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.Name = "LicenseMgrForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "License Manager"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menu_file As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_install_lic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_about As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents order_multiple_lbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents File1_lst As System.Windows.Forms.ListBox
    Friend WithEvents lic_opt_lbl As System.Windows.Forms.Label
    Friend WithEvents CopyAllBtn As System.Windows.Forms.Button
    Friend WithEvents hid_lbl As System.Windows.Forms.Label
    Friend WithEvents org_name_lbl As System.Windows.Forms.Label
    Friend WithEvents user_name_lbl As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents SerLbl As System.Windows.Forms.Label
    Friend WithEvents StatusLbl As System.Windows.Forms.Label
    Friend WithEvents BuyNowBtn As System.Windows.Forms.Button
    Friend WithEvents LinkLbl As System.Windows.Forms.LinkLabel
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

End Class
End Namespace
