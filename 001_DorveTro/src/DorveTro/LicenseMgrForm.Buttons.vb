' Runs the licence manager form's buttons and menus. The buy button and the copy button both check
' the hardware ID, name, organisation and auto-update box. The buy button opens a purchase web
' address built from those fields. The copy button puts a "~"-separated label/value text on the
' clipboard. Internationalise sets every caption from resource texts, and the file-list methods
' fill File1_lst with the files matching a pattern in one folder.
Imports Microsoft.VisualBasic.FileIO
Imports System.Web

Namespace DorveTro
Partial Public Class LicenseMgrForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The application version string, read once when the form is created and shown by the About
    ''' menu item.
    ''' </summary>
    Dim ver As String = My.Application.Info.Version.ToString
    Dim table As DataTable

    Friend WithEvents menu_exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents hardware_id_txt As System.Windows.Forms.TextBox
    Friend WithEvents Orgname_txt As System.Windows.Forms.TextBox
    Friend WithEvents Username_txt As System.Windows.Forms.TextBox
    Friend WithEvents SaveBtn As System.Windows.Forms.Button
    Friend WithEvents auto_update_dis_chk As System.Windows.Forms.CheckBox
    Friend WithEvents menu_open_folder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransferLicenseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyHIDBtn As System.Windows.Forms.Button

    ''' <summary>
    ''' Refuses to open a purchase page when IsLicensed() is true or a confirmation code is already
    ''' held. Otherwise it validates the fields and starts the built address with the shell's
    ''' default handler.
    ''' </summary>
    Private Sub BuyNowBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuyNowBtn.Click
        If IsLicensed() Or Len(confirmation_code) <> 0 Then
            MessageBox.Show("", "Fabrikam", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim hardware_str As String = hardware_id_txt.Text
        ' "~" is stripped from the name and organisation, so a name of "~~" becomes empty and
        ' fails the check below.
        Dim myAddress As String = Replace(Username_txt.Text, "~", "")
        Dim orgname_str As String = Replace(Orgname_txt.Text, "~", "")

        ' The ID must be exactly 24 characters and contain no "~", because "~" separates the
        ' fields in the text that CopyAllBtn_Click builds.
        If Len(hardware_str) <> 24 Or InStr(hardware_str, "~") > 0 Then
            MessageBox.Show(LoadResstring(20), "Fabrikam", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(myAddress) < 1 Then
            MessageBox.Show(LoadResstring(21), "Fabrikam", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(orgname_str) > 0 Then
            myAddress = myAddress & "" & orgname_str
        End If

        Dim prodid As String
        ' The checkbox chooses the product marker that is sent as the version parameter of the
        ' address.
        If auto_update_dis_chk.Checked Then
            prodid = "#BUNDLES-WITH-PRIMARY#"
        Else
            prodid = ""
        End If

        myAddress = myAddress & "" & prodid

        ' Name and organisation are URL-encoded from the raw text boxes, "~" included, while the
        ' hardware ID is appended as typed after passing the 24-character check.
        Dim query_str = "https://shop.example/purchase-now/?address=" & HttpUtility.UrlEncode(Username_txt.Text) & "&orgname=" & HttpUtility.UrlEncode(Me.Orgname_txt.Text) & "&hardware_string=" & hardware_str & "&version=" & prodid & "&country_shortcode=" & country_shortcode & ""

        ' If starting the address throws, the user can press OK to copy it to the clipboard and
        ' paste it into a browser by hand.
        Try
            System.Diagnostics.Process.Start(query_str)
        Catch ex As System.Exception
            If MessageBox.Show("" & query_str & "", "Fabrikam", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Clipboard.Clear()
                Clipboard.SetText(query_str)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Builds one text of label~value~ pairs, with the labels taken from the same resource texts as
    ''' the form's captions, and places it on the clipboard.
    ''' </summary>
    Private Sub CopyAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyAllBtn.Click

        Dim clipboard_str As String
        Dim mgr_data As String

        Dim hardware_id_val = hardware_id_txt.Text

        'USERNAME IS NO LONGER REQ'D, BUT IT IS SO NO OTHER CODE NEEDS TO BE CHANGED (AND IT'S USEFUL METADATA)
        Dim Username_val = Username_txt.Text

        Dim OrgNameVal = Orgname_txt.Text

        If auto_update_dis_chk.Checked Then
            mgr_data = "#BUNDLES-WITH-PRIMARY#"
        Else
            mgr_data = ""
        End If

        'ALL HW-ID SHOULD BE EXACTLY 24 NUMBERS OR CHARS
        If Len(hardware_id_val) <> 24 Or InStr(hardware_id_val, "~") > 0 Then
            MessageBox.Show(Module1.LoadResstring(20), "Fabrikam", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The clipboard is cleared only after validation has passed.
        Clipboard.Clear()

        ' Empty values still add their "~" separators to keep the positions. For example, name
        ' "Ann", no organisation, a 24-character ID and the box unchecked give
        ' label3~Ann~label4~~label5~ID~label6~~ followed by the serial line.
        clipboard_str = Module1.LoadResstring(3) & "~" & Username_txt.Text & "~"
        clipboard_str = clipboard_str & Module1.LoadResstring(4) & "~" & Orgname_txt.Text & "~"
        clipboard_str = clipboard_str & Module1.LoadResstring(5) & "~" & hardware_id_txt.Text & "~"
        clipboard_str = clipboard_str & Module1.LoadResstring(6) & "~" & mgr_data & "~"

        ' The confirmation pair is added only when a code exists, so the number of fields in the
        ' copied text varies.
        If Len(confirmation_code) > 0 Then
            clipboard_str = clipboard_str & Module1.LoadResstring(47) & "~" & confirmation_code & "~"
        End If

        clipboard_str = clipboard_str & ""
        ' The serial number is always the last field, with its label written inline rather than
        ' taken from resources.
        clipboard_str = clipboard_str & "Serial No = " & serialno() & "~"

        Clipboard.SetText(clipboard_str)

    End Sub
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_about.Click
        MessageBox.Show("" & ver, "Fabrikam", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' The four field labels use texts 3 to 6, the same texts CopyAllBtn_Click uses as field labels,
    ''' so the copied labels match the form.
    ''' </summary>
    Public Sub Internationalise()
        Me.Text = Replace(Module1.LoadResstring(1), "", "")
        GroupBox1.Text = Module1.LoadResstring(2)
        user_name_lbl.Text = Module1.LoadResstring(3)
        org_name_lbl.Text = Module1.LoadResstring(4)
        hid_lbl.Text = Module1.LoadResstring(5)
        lic_opt_lbl.Text = Module1.LoadResstring(6)
        auto_update_dis_chk.Text = Module1.LoadResstring(7)
        order_multiple_lbl.Text = Module1.LoadResstring(8)
        CopyAllBtn.Text = Module1.LoadResstring(61)
        CopyHIDBtn.Text = Module1.LoadResstring(10)
        SaveBtn.Text = Module1.LoadResstring(11)
        menu_file.Text = Module1.LoadResstring(12)
        menu_about.Text = LoadResstring(14)
        menu_exit.Text = Module1.LoadResstring(15)
        ' The link label shows the country short code, which is the same value the purchase
        ' address sends.
        LinkLbl.Text = "" & country_shortcode & ""
        BuyNowBtn.Text = LoadResstring(37)
        TransferLicenseToolStripMenuItem.Text = LoadResstring(38)
        menu_open_folder.Text = LoadResstring(39)
        menu_open_folder.Text = Module1.LoadResstring(60)
    End Sub


    ''' <summary>
    ''' Replaces File1_lst's items with the top-level files in path that match pathpattern. If the
    ''' folder does not exist, it returns at once and the list keeps its old contents.
    ''' </summary>
    Public Sub PopulateFile1(ByVal path As String, ByVal pathpattern As String)
        If My.Computer.FileSystem.DirectoryExists(path) Then
            File1_lst.Items.Clear()

            For Each foundFile As String In My.Computer.FileSystem.GetFiles( _
                path, FileIO.SearchOption.SearchTopLevelOnly, pathpattern)

                File1_lst.Items.Add(foundFile)
            Next

        Else
            Return
        End If

    End Sub

    ''' <summary>
    ''' Lists the licence key files installed in the program's folder.
    ''' </summary>
    Public Sub InitFileControls()
        ' InitFileControls and PopulateFile2 fill the same list, so whichever runs last decides
        ' what it shows, as long as its folder exists.
        PopulateFile1(My.Application.Info.DirectoryPath, "*.lic")
    End Sub

    ''' <summary>
    ''' Lists the licence files installed in the user licence folder.
    ''' </summary>
    Public Sub PopulateFile2()
        PopulateFile1(GetNetworkNotepadUserApplicationDataFolder(), "*.notepad")
    End Sub

    Private Sub OpenFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_open_folder.Click
        ' Opens the application's base directory in the shell's file browser.
        System.Diagnostics.Process.Start(AppDomain.CurrentDomain.BaseDirectory)
    End Sub
End Class
End Namespace
