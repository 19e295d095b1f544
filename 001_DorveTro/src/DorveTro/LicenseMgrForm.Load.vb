' Sets up the license manager window when it loads, after language and sheet initialisation. It
' reads any stored confirmation code and either shows the installed license's user, organisation,
' feature bit and expiry, or prefills those fields from the registry for activation. It then
' builds a blank string table and shows the hardware ID and serial label. When no confirmation
' code is stored and the command line names a .lic file, it checks that name against the hardware
' ID, backs up existing key files, copies the new file beside the application and ends the
' program.
Namespace DorveTro
Partial Public Class LicenseMgrForm
    Inherits System.Windows.Forms.Form

    Private Sub LicenseMgrForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim newRow As DataRow
        Dim i As Integer
        Dim arg As String
        Dim hardwareId As String
        Dim c As Integer
        Dim folderPos As Integer
        Dim sepPos As Integer
        Dim keyName As String
        Dim sourceFile As String
        Dim cutPos As Integer
        Dim column As DataColumn
        Dim destFile As String

        lang = LoadRegistryString("", "", "", "EnglishAU")
        If lang = "" Then
            lang = ""
        End If

        InitSheet()

        Internationalise()

        confirmation_code = LoadRegistryString("Nmans_Lic_Code", "num1", My.Resources.confirmation_code, "")
        ' With a license installed, the name and organisation boxes and the checkbox are locked,
        ' because their values come from ReadLicenseFeatures rather than from the user.
        If LicenseInstalled() Then
            GroupBox2.Text = LoadResstring(40)
            StatusLbl.Visible = True
            ReactivateLicenseToolStripMenuItem.Visible = False
            Username_txt.Enabled = False
            Orgname_txt.Enabled = False
            auto_update_dis_chk.Enabled = False

            ReadLicenseFeatures()
            Username_txt.Text = ali_user_name
            Orgname_txt.Text = ali_organisation

            ' Only bit 0 drives the auto-update checkbox, so feature bits 5 (binary 101) check it
            ' while 4 (binary 100) leave it clear.
            If (ali_feature_bits And 1) <> 0 Then
                auto_update_dis_chk.Checked = True
            Else
                auto_update_dis_chk.Checked = False
            End If

            If LicenseExpires() Then
                StatusLbl.Text = LoadResstring(41) & "" & LoadResstring(42) & "" & LicenseExpiryDate().ToString
            Else
                StatusLbl.Text = LoadResstring(43)
            End If
        Else
            TransferLicenseToolStripMenuItem.Enabled = False

            ' A confirmation code without an installed license means activation is pending, so
            ' installing is offered and the inputs are locked; with no code the user may type
            ' details and buy.
            If Len(confirmation_code) > 0 Then
                GroupBox2.Text = LoadResstring(40)
                StatusLbl.Visible = True
                StatusLbl.Text = LoadResstring(44)
                menu_install_lic.Visible = True
                menu_install_lic.Enabled = True
                Username_txt.Enabled = False
                Orgname_txt.Enabled = False
                auto_update_dis_chk.Enabled = False
            Else
                BuyNowBtn.Enabled = True
                GroupBox2.Text = ""
                StatusLbl.Visible = False
                LinkLbl.Visible = True
                ReactivateLicenseToolStripMenuItem.Visible = False
                menu_install_lic.Enabled = False
                Username_txt.Enabled = True
                Orgname_txt.Enabled = True
                auto_update_dis_chk.Enabled = True
            End If

            Username_txt.Text = LoadRegistryString("Nmans_Lic_Code", "num1", My.Resources.ali_user_name, "")
            Orgname_txt.Text = LoadRegistryString("Nmans_Lic_Code", "num1", My.Resources.ali_organisation, "")
            ' Val reads leading digits, so a stored "3" gives 3 And 1 = 1 and checks the box,
            ' while non-numeric text gives 0 and leaves it clear.
            auto_update_dis_chk.Checked = (CInt(Val(LoadRegistryString("Nmans_Lic_Code", "num1", My.Resources.selected_license_feature_bits, ""))) And 1) = 1
        End If

        ' The table gets three string columns and sixteen empty rows.
        table = New DataTable

        For i = 1 To 3
            column = New DataColumn()
            column.DataType = Type.GetType("System.String")
            table.Columns.Add(column)
        Next

        For i = 1 To 16
            newRow = table.NewRow
            table.Rows.Add(newRow)
        Next

        arg = "Unknown"

        ArgExtract(arg, "=")

        hardwareId = ""
        hardwareId = GetHardwareId()
        hardware_id_txt.Text = hardwareId

        ' The label is made visible in both branches; only a positive numeric registry value adds
        ' the serial number text.
        If Val(LoadRegistryString("", "", "", "")) > 0 Then
            SerLbl.Text = "" & serialno()
            SerLbl.Visible = True
        Else
            SerLbl.Text = ""
            SerLbl.Visible = True
        End If

        If Len(confirmation_code) = 0 Then
            ' InStrRev returns the position of the last ".lic" in the raw command line; 0 means no
            ' key file was passed and the form stays open normally.
            c = InStrRev(Command(), ".lic")

            If c > 0 Then
                Try
                    InitFileControls()

                    ' Trace for the argument "C:\k\ab.cd.ef.lic": the text before ".lic" with
                    ' quotes removed is C:\k\ab.cd.ef, the folder cut leaves ab.cd.ef, and the two
                    ' dot cuts leave ab.
                    keyName = Microsoft.VisualBasic.Left(Command(), c - 1).Replace("""", "").Replace("'", "")

                    folderPos = InStrRev(keyName, IO.Path.DirectorySeparatorChar)
                    If folderPos > 0 Then
                        keyName = Mid(keyName, folderPos + 1)
                    End If

                    cutPos = InStrRev(keyName, ".")
                    If cutPos > 0 Then
                        keyName = Microsoft.VisualBasic.Left(keyName, cutPos - 1)
                    End If

                    cutPos = InStrRev(keyName, ".")
                    If cutPos > 0 Then
                        keyName = Microsoft.VisualBasic.Left(keyName, cutPos - 1)
                        keyName = Trim(keyName)
                    End If

                    ' The destination name is fixed here, so the further trimming of keyName below
                    ' affects only the hardware check, not the copied file's name.
                    destFile = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & keyName & ".lic"

                    If Len(keyName) > 9 Then
                        If Mid(keyName, Len(keyName) - 4, 1) = "" And Mid(keyName, Len(keyName) - 9, 1) = "" Then
                            sepPos = InStrRev(keyName, "")
                            If sepPos > 0 Then
                                keyName = Mid(keyName, sepPos + 1)
                            End If

                            sepPos = InStrRev(keyName, "")
                            If sepPos > 0 Then
                                keyName = Mid(keyName, sepPos + 1)
                            End If

                            ' The trimmed key name must match the same number of trailing hardware
                            ' ID characters; on a mismatch, Cancel ends the program and OK carries
                            ' on with the install.
                            If keyName <> Microsoft.VisualBasic.Right(hardwareId, Len(keyName)) Then
                                If MessageBox.Show("" & hardwareId & "" & LoadResstring(24) & "" & Microsoft.VisualBasic.Right(hardwareId, Len(keyName)) & "" & LoadResstring(25) & "" & keyName & "" & LoadResstring(26), LoadResstring(27), MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                                    End
                                End If
                            End If
                        End If
                    End If

                    If c > 0 Then
                        sourceFile = Command().Replace("""", "")

                        MessageBox.Show(LoadResstring(28) & "" & LoadResstring(29) & "" & sourceFile & "" & LoadResstring(30) & "" & destFile & "", "License Manager Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                        Try
                            PopulateFile1(My.Application.Info.DirectoryPath, "*.lic")

                            ' Each key file in File1_lst is copied beside itself. A failure here
                            ' only shows a message, and the main copy below still runs.
                            For i = 0 To File1_lst.Items.Count - 1
                                ' The backup name keeps everything up to the dot of the last
                                ' ".lic" and appends "bak", so x.lic becomes x.bak, and an earlier
                                ' backup is overwritten.
                                My.Computer.FileSystem.CopyFile(File1_lst.Items(i).ToString, Microsoft.VisualBasic.Left(File1_lst.Items(i).ToString, InStrRev(File1_lst.Items(i).ToString, ".lic")) & "bak", True)
                            Next

                        Catch ex As Exception
                            MessageBox.Show("Error reading keyfiles", "License Manager Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        End Try

                        ' AllDialogs shows the system copy dialogs; a user cancel throws, which
                        ' jumps to the outer Catch and skips the log entry and the success
                        ' message.
                        FileIO.FileSystem.CopyFile(sourceFile, destFile, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)

                        LogAction("" & sourceFile)

                        MessageBox.Show(LoadResstring(31).Replace("\n", vbCrLf), "License Manager Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If

                Catch ex As Exception
                    ' Whether the install succeeds or fails, the End after this Try terminates the
                    ' application.
                    LogAction("LicenseManager - LicenceStrign load exception: ")
                    MessageBox.Show(LoadResstring(32), "License Manager Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End Try

                End
            End If

            ' This point is reached only when no key file was passed; finding more than one .lic
            ' file in the application folder shows a warning naming that folder.
            If System.IO.Directory.GetFiles(My.Application.Info.DirectoryPath, "*.lic").Length > 1 Then
                MessageBox.Show("" & My.Application.Info.DirectoryPath & "", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

    End Sub

End Class
End Namespace
