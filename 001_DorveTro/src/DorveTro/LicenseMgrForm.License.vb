' Transfers and reactivates this form's licence, and wraps Licensing.LicenseManager2 for licence
' status, expiry, key validation and hardware id. A transfer first checks the current licence. It
' then runs two dialogs and an optional password prompt, gets a confirmation code from the engine,
' and stores that code with the owner details in the same registry section serialno reads. Finally
' it opens a reactivation URL and restarts the application. Reactivation accepts a typed key once
' no licence is installed, clears the stored code and restarts. The owner fields and transfer
' password come from ReadLicenseFeatures, and each step is written to a log file through
' LogAction.
Imports System.IO
Imports System.Web

Namespace DorveTro
Partial Public Class LicenseMgrForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the full reactivation URL built during a transfer, including the unmasked transfer
    ''' password when one exists.
    ''' </summary>
    Dim URL As String
    ''' <summary>
    ''' Filled from the engine's trial info by ReadLicenseFeatures, and possibly replaced by a
    ''' placeholder in TransferPasswordLogic.
    ''' </summary>
    Dim ali_transfer_password As String

    Friend WithEvents ReactivateLicenseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#Region "Open, Log and Modal Windows"

    Private Sub TransferLicenseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TransferLicenseToolStripMenuItem.Click

        Dim code_body As String
        Dim check_character As String

        ' A transfer needs a working licence to give up; CheckLicense rereads every licence file
        ' before answering.
        If Not CheckLicense() Then
            MessageBox.Show(My.Resources.set_key, My.Resources.application_modal_box_title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Load the modal dialogs containing the transfer details.
        If SelectLicenseToTransfer.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If

        If ConfirmTransfer.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If

        ' Only a cancelled password dialog stops the transfer here; with no password the prompt is
        ' skipped.
        If Not TransferPasswordLogic() Then
            Exit Sub
        End If

        ' Calling ConfirmationCode makes the engine transfer the licence, so every step after this
        ' point runs with this machine's licence already given up.
        confirmation_code = ConfirmationCode()

        ' The code is rebuilt from everything but its last character plus its twelfth character.
        ' For "ABCDEFGHIJKLMN" the result is "ABCDEFGHIJKLML". A 12-character code comes back
        ' unchanged. For codes shorter than 12, Mid returns an empty string, so "ABCDE" becomes
        ' "ABCD".
        If Len(confirmation_code) > 0 Then
            code_body = Strings.Left(confirmation_code, Len(confirmation_code) - 1)
            check_character = Mid(confirmation_code, 12, 1)
            confirmation_code = code_body & check_character
        Else
            LogAction(My.Resources.no_confirmation_code)
            MessageBox.Show(My.Resources.no_confirmation_code, My.Resources.application_modal_box_title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Write out the required constants for the registry.
        SaveSetting("Nmans_Lic_Code", "num1", My.Resources.confirmation_code, confirmation_code)
        ' These values share the "Nmans_Lic_Code" section that serialno also reads, and are kept
        ' so the transfer details survive the restart.
        SaveSetting("Nmans_Lic_Code", "num1", My.Resources.ali_user_name, ali_user_name)
        SaveSetting("Nmans_Lic_Code", "num1", My.Resources.ali_organisation, ali_organisation)
        SaveSetting("Nmans_Lic_Code", "num1", My.Resources.selected_license_feature_bits, ali_feature_bits.ToString)

        ' Disabling the menu item blocks a second transfer in this session, because the licence
        ' has already been handed back.
        TransferLicenseToolStripMenuItem.Enabled = False

        ' VB's And evaluates both sides, so CheckLicense rereads the licence files here even when
        ' no code exists.
        If Not CheckLicense() And Len(confirmation_code) > 0 Then
            ReactivateLicenseToolStripMenuItem.Enabled = True
        Else
            ReactivateLicenseToolStripMenuItem.Enabled = False
        End If

        'Create the URL to pass as a parameter. This URL will be used to reactivate the license shortly.
        URL = "https://licensing.example/ac.php?ber=" & serialno() & "&ali=" & HttpUtility.UrlEncode(ali_user_name) _
            & "&alio=" & HttpUtility.UrlEncode(ali_organisation) _
            & "&alift=" & HttpUtility.UrlEncode(ali_feature_bits.ToString) & "&cc=" & HttpUtility.UrlEncode(confirmation_code)

        Dim logged_url As String = URL
        If Len(ali_transfer_password) > 0 Then
            URL = URL & "&atp=" & HttpUtility.UrlEncode(ali_transfer_password)
            ' The log copy masks the password, while the URL actually opened still carries it.
            logged_url = logged_url & "&atp=********"
        End If

        LogAction("ACITVATION URL: " & logged_url)

        ' Finally, redirect the user to the website - to transfer the license.
        URLFrm.Text = Module1.LoadResstring(52)
        URLFrm.Message = Module1.LoadResstring(46)
        URLFrm.URL = URL
        URLFrm.ShowDialog()

        MessageBox.Show(Module1.LoadResstring(53), My.Resources.application_modal_box_title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The restart makes the form start again from the registry values just saved.
        Application.Restart()

    End Sub

    Private Function TransferPasswordLogic() As Boolean
        'Has a transfer password been entered??
        'If not force it.
        If ali_organisation = "Gallavex" And Len(ali_transfer_password) = 0 Then
            ali_transfer_password = "no_password_provided"
        End If

        If Len(ali_transfer_password) > 0 Then
            ' The dialog receives the expected password; any result other than OK counts as a
            ' refusal.
            Dim PasswordDialogboxInstance As New PasswordDialogBox(ali_transfer_password)
            If PasswordDialogboxInstance.ShowDialog() <> DialogResult.OK Then
                Return False
            End If
            Return True
        Else
            Return True
        End If
    End Function

    Private Sub ReactivateLicenseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReactivateLicenseToolStripMenuItem.Click

        ' Reactivation only makes sense with no valid licence; with one installed the user is told
        ' to use their key instead.
        If CheckLicense() Then
            MessageBox.Show(My.Resources.set_key, My.Resources.application_modal_box_title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim alphanum_licence_key As String = InputBox(Module1.LoadResstring(55) & " - " & serialno() & Module1.LoadResstring(56), Module1.LoadResstring(54), "", -1, -1)

        ' InputBox returns an empty string on Cancel, and VB treats that as equal to Nothing, so
        ' both Cancel and an empty entry end here.
        If alphanum_licence_key = Nothing Then
            Exit Sub
        End If

        If ActivateLicenseKey(alphanum_licence_key) Then
            MessageBox.Show(Module1.LoadResstring(57), My.Resources.application_modal_box_title, MessageBoxButtons.OK, MessageBoxIcon.Information)

            ReactivateLicenseToolStripMenuItem.Enabled = False

            ' The log text includes the result of calling TransferLicense again, so building this
            ' message calls the engine.
            LogAction("Transfer and renew license in progress...  ali_alpha_numerics_key detected! " _
                      & Licensing.LicenseManager2.TransferLicense() & ":" & alphanum_licence_key)

            ' Clearing the stored confirmation code means the next start finds no pending
            ' transfer.
            SaveSetting("Nmans_Lic_Code", "num1", My.Resources.confirmation_code, "")

            LogAction("License reactivated.")

            MessageBox.Show(Module1.LoadResstring(53), My.Resources.application_modal_box_title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Restart()
        Else
            LogAction("ISA make-up download failed." & serialno() & ":" & alphanum_licence_key)

            System.Windows.Forms.MessageBox.Show("Gallavex license server not yet downloading key.  Please contact your administrator" _
                                                 , My.Resources.application_modal_box_title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' The three-second pause blocks the UI thread after the warning.
            System.Threading.Thread.Sleep(3000)
        End If

    End Sub
#End Region
#Region "Product License Manager"

    Sub ReadLicenseFeatures()

        ' Each module's parameters (bits in check signature) are called 'feature bits'.
        Dim license_counter As Integer = 0
        Dim feature_description As String
        Dim feature_value As String

        ' Walks the engine's SortedList by index. Keys are lower-cased before matching, and
        ' unknown keys are ignored.
        While license_counter < FeatureDescriptions.Count

            Dim feature_key As String = FeatureDescriptions.GetKey(license_counter).ToString
            feature_value = FeatureDescriptions.GetByIndex(license_counter).ToString
            feature_description = feature_key.ToLower()

            Select Case feature_description
                Case "ali_organisation"
                    ali_organisation = feature_value
                Case "ali_user_name"
                    ali_user_name = feature_value
                Case "ali_feature_bits"
                    ' Val reads only the leading number, so "12abc" gives 12 and non-numeric text
                    ' gives 0.
                    ali_feature_bits = Val(feature_value)
                Case "ali_transfer_password"
                    ali_transfer_password = feature_value
            End Select

            license_counter += 1
        End While

    End Sub

    ''' <summary>
    ''' Each installed licence key file is handed to the licence engine; the form is licensed when
    ''' the engine accepted one.
    ''' </summary>
    Function LicenseInstalled() As Boolean
        InitFileControls()
        For Each licence_file As Object In File1_lst.Items
            ' A file that fails to load is logged and skipped, so the remaining files are still
            ' tried.
            Try
                Licensing.LicenseManager2.readFromFile(licence_file.ToString)
            Catch ex As Exception
                LogAction("Licence file not read: " & licence_file.ToString)
            End Try
        Next
        Return Licensing.LicenseManager2.Licensed
    End Function

    Function IsLicensed() As Boolean
        Return Licensing.LicenseManager2.Licensed
    End Function

    Function CheckLicense() As Boolean
        Return LicenseInstalled()
    End Function

    Function LicenseExpires() As Boolean
        Return Licensing.LicenseManager2.UsingEvaluation
    End Function

    Function LicenseExpiryDate() As Date
        ' trialDays counts minutes in Runtime_Minutes mode and days otherwise, so a value of 30
        ' means 30 minutes after trialStartDate in one case and 30 days in the other.
        If Licensing.LicenseManager2.startUpMode = Licensing.TrialLimit.Runtime_Minutes Then
            Return Licensing.LicenseManager2.trialStartDate.AddMinutes(Licensing.LicenseManager2.trialDays)
        End If
        Return Licensing.LicenseManager2.trialStartDate.AddDays(Licensing.LicenseManager2.trialDays)
    End Function

    Function ActivateLicenseKey(ByVal key As String) As Boolean
        Return Licensing.LicenseManager2.ValidateCode(key)
    End Function

    ''' <summary>
    ''' Transferring invalidates this machine's licence; the engine answers with the confirmation
    ''' code, or with nothing.
    ''' </summary>
    Function ConfirmationCode() As String
        Return Licensing.LicenseManager2.TransferLicense()
    End Function

    Function GetHardwareId() As String
        Return Licensing.LicenseManager2.GetHardwareID()
    End Function

    Function FeatureDescriptions() As SortedList
        Return Licensing.LicenseManager2.trialInfo
    End Function

    Sub LogAction(ByVal message As String)
        Dim file As System.IO.FileStream
        Dim str As System.IO.StreamWriter
        Dim filePath As String
        Dim mode As System.IO.FileMode

        ' Determine where to save the text file.
        filePath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZalveNoSyvaRenLog.txt"

        ' Open the file for append, or create it if it does not exist.
        If My.Computer.FileSystem.FileExists(filePath) Then
            mode = FileMode.Append
        Else
            mode = FileMode.Create
        End If

        ' Every exception is swallowed, so a failure to write the log never interrupts licensing.
        Try
            file = New FileStream(filePath, mode)

            ' Create a StreamWriter from FileStream.
            str = New StreamWriter(file)

            Try
                ' Write to the file with a time stamp.
                str.WriteLine(Date.Now.ToString & " - " & message)
            Catch ex As Exception
            Finally
                ' Close the StreamWriter.
                str.Close()
            End Try

        Catch ex As Exception
        End Try

    End Sub


    Function serialno() As String

        Dim ret_val As String  ' we will return the computer ID string
        Dim ret_val_hex As String  ' the hex representation of the flags to be returned

        ' The "num1" value is a colon-separated list of hex fields; a missing value becomes "0:0".
        ' Every field must be valid hex, or Convert.ToInt32 throws and nothing here catches it.
        ret_val = GetSetting("Nmans_Lic_Code", "num1", "num1", "default")

        If ret_val = "default" Then
            ret_val = "0:0"
        End If

        Dim hash_bytes_array() As String = Split(ret_val, ":")
        Dim sum_of_all_bytes As Integer = Convert.ToInt32(hash_bytes_array(0), 16)
        Dim last_byte As Integer = UBound(hash_bytes_array)

        Dim count As Integer = 1

        ' XORs each field into the first. For "0A:03" that is 10 Xor 3 = 9.
        While count <= last_byte
            sum_of_all_bytes = sum_of_all_bytes Xor (Convert.ToInt32(hash_bytes_array(count), 16))
            count += 1
        End While

        ' The constant offset is added after the XOR, so "0A:03" gives 9 + 1359 = 1368, which is
        ' hex 558.
        sum_of_all_bytes = sum_of_all_bytes + 1359

        count = CInt(Val(GetSetting("Nmans_Lic_Code", "num1", "num2", "0")))

        ' A positive "num3" sets bit 15 of the "num2" count. With num2 = 5 and num3 = 1 the count
        ' is 32773, which is hex 8005.
        If Val(GetSetting("Nmans_Lic_Code", "num1", "num3", "0")) > 0 Then
            count = count Or 32768
        End If

        'Now convert the integers to Hex
        ret_val_hex = Hex(count)

        ' The result is the checksum, the flags and the raw value joined by colons. For the values
        ' above that is "558:8005:0A:03", and with no settings it is "54F:0:0:0".
        Return Hex(sum_of_all_bytes) & ":" & ret_val_hex & ":" & ret_val

    End Function

#End Region

    Private Sub CopyHIDBtn_Click(sender As Object, e As EventArgs) Handles CopyHIDBtn.Click
        ' Clipboard.SetText rejects an empty string, so this needs hardware_id_txt to contain
        ' text.
        System.Windows.Forms.Clipboard.SetText(hardware_id_txt.Text)
    End Sub

End Class

End Namespace
