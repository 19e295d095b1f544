Imports System.IO
Imports Xunit

''' <summary>L2 to L10: each button and menu item of the window, clicked as a user clicks it.</summary>
Public Class JobTests
    ''' <summary>
    ''' The program writes this log in the user's application-data folder. L6 and L9 search the
    ''' whole file with Contains, so a matching line left by an earlier run also passes.
    ''' </summary>
    Shared ReadOnly LogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ZalveNoSyvaRenLog.txt")

    ''' <summary>Clears what a transfer stores, or stores it as a transfer does.</summary>
    Public Shared Sub Transferred(ByVal stored As Boolean)
        ' DeleteSetting throws ArgumentException when the section does not exist, so catching it
        ' lets Transferred(False) run whether or not anything was stored.
        Try
            DeleteSetting("Nmans_Lic_Code")
        Catch ex As ArgumentException
        End Try
        ' These four values under section num1 are what the transfer tests rely on. After they are
        ' stored, opening the window first shows a "Licence transfer" dialog (asserted in
        ' CopyAllAddsTheConfirmationCodeOfAStoredTransfer), and copy-all adds the confirmation
        ' code.
        If stored Then
            SaveSetting("Nmans_Lic_Code", "num1", "confirmation_code", "ABCDEFGHIJK7")
            SaveSetting("Nmans_Lic_Code", "num1", "ali_user_name", "Ann")
            SaveSetting("Nmans_Lic_Code", "num1", "ali_organisation", "Org")
            SaveSetting("Nmans_Lic_Code", "num1", "selected_license_feature_bits", "1")
        End If
    End Sub

    ''' <summary>
    ''' Controls are found by Name at any depth. A missing name makes Find return Nothing, and the
    ''' assignment then fails the test with a NullReferenceException.
    ''' </summary>
    Private Shared Sub Fill(ByVal form As Form, ByVal name As String, ByVal organisation As String)
        Dialogs.Find(Of TextBox)(form, "username_txt").Text = name
        Dialogs.Find(Of TextBox)(form, "Orgname_txt").Text = organisation
        Dialogs.Find(Of CheckBox)(form, "auto_update_dis_chk").Checked = True
    End Sub

    ''' <summary>
    ''' Expected clipboard texts and addresses are built from this value, so they follow whatever ID
    ''' the window computed on the machine running the test.
    ''' </summary>
    Private Shared Function HardwareId(ByVal form As Form) As String
        Return Dialogs.Find(Of TextBox)(form, "hardware_id_txt").Text
    End Function

    ''' <summary>
    ''' Seen must hold exactly one entry at the end. That shows the first click, with a valid ID,
    ''' opened no dialog, and only the 3-character ID was refused.
    ''' </summary>
    <Fact>
    Public Sub L2_CopyAllPutsTheLabelledFieldsOnTheClipboard()
        ' With no stored transfer there is no dialog at opening, and no Confirmation Code pair
        ' appears in the copied text.
        Transferred(False)
        Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
            Fill(form, "Ann", "Org")
            Dialogs.Find(Of Button)(form, "CopyAllBtn").PerformClick()
            ' Each label and each value is followed by "~", and the trailing serial text is
            ' followed by "~" too, with no label before it.
            Assert.Equal("User Name~Ann~Organisation~Org~Hardware ID~" & HardwareId(form) & "~License Options~#BUNDLES-WITH-PRIMARY#~Serial No = 54F:0:0:0~", Clipboard.GetText())
            Dialogs.Find(Of TextBox)(form, "hardware_id_txt").Text = "ABC"
            Dialogs.Find(Of Button)(form, "CopyAllBtn").PerformClick()
            Assert.Equal({"Fabrikam: The hardware ID must be 24 characters long."}, dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub CopyAllAddsTheConfirmationCodeOfAStoredTransfer()
        ' Opened shows the transfer dialog during load. Its modal loop pumps the Dialogs timer,
        ' which answers it, so Seen(0) is already filled when Opened returns.
        Transferred(True)
        Try
            Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
                Assert.StartsWith("Licence transfer: ", dialogs.Seen(0))
                Dialogs.Find(Of Button)(form, "CopyAllBtn").PerformClick()
                Assert.Equal("User Name~Ann~Organisation~Org~Hardware ID~" & HardwareId(form) & "~License Options~#BUNDLES-WITH-PRIMARY#~Confirmation Code~ABCDEFGHIJK7~Serial No = 54F:0:0:0~", Clipboard.GetText())
            End Using
        Finally
            ' This runs in Finally so that later tests start with no stored transfer even when an
            ' assertion here fails.
            Transferred(False)
        End Try
    End Sub

    <Fact>
    Public Sub L3_CopyPutsTheHardwareIdOnTheClipboard()
        ' No Dialogs instance is created here, so any modal dialog at opening would wait
        ' unanswered. Clearing the stored transfer keeps the window from showing one.
        Transferred(False)
        Using form As LicenseMgrForm = Dialogs.Opened()
            Dialogs.Find(Of Button)(form, "CopyHIDBtn").PerformClick()
            Assert.Equal(HardwareId(form), Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub L4_BuyNowOffersThePurchaseAddress()
        Transferred(False)
        Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
            ' The space and the ampersand show the address encoding: "Ann Lee" becomes Ann+Lee and
            ' "A&B" becomes A%26B.
            Fill(form, "Ann Lee", "A&B")
            Dialogs.Find(Of Button)(form, "BuyNowBtn").PerformClick()
            Dim address As String = "https://shop.example/purchase-now/?address=Ann+Lee&orgname=A%26B&hardware_string=" & HardwareId(form) & "&version=#BUNDLES-WITH-PRIMARY#&country_shortcode=AU"
            ' The address is both shown in a dialog and placed on the clipboard.
            Assert.Equal({"Fabrikam: " & address}, dialogs.Seen)
            Assert.Equal(address, Clipboard.GetText())
        End Using
    End Sub

    ''' <summary>
    ''' Trace of the two clicks: the name "~~" with a valid ID gives only the user-name message.
    ''' Then the name "~~" with the 4-character ID "ABC~" gives only the length message. So the ID
    ''' length is checked before the name, and each click reports one problem.
    ''' </summary>
    <Fact>
    Public Sub BuyNowChecksItsInput()
        Transferred(False)
        Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
            Fill(form, "~~", "Org")
            Dialogs.Find(Of Button)(form, "BuyNowBtn").PerformClick()
            Dialogs.Find(Of TextBox)(form, "hardware_id_txt").Text = "ABC~"
            Dialogs.Find(Of Button)(form, "BuyNowBtn").PerformClick()
            Assert.Equal({"Fabrikam: Please enter a user name.", "Fabrikam: The hardware ID must be 24 characters long."}, dialogs.Seen)
        End Using
        Transferred(True)
        Try
            Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
                Dialogs.Find(Of Button)(form, "BuyNowBtn").PerformClick()
                ' Seen(0) is the transfer dialog from opening. Seen(1) is Buy Now's dialog, whose
                ' read text is empty when a transfer is stored.
                Assert.Equal("Fabrikam: ", dialogs.Seen(1))
            End Using
        Finally
            Transferred(False)
        End Try
    End Sub

    <Fact>
    Public Sub L5_ShopLinkOffersTheShopAddress()
        Transferred(False)
        Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
            Dim link As LinkLabel = Dialogs.Find(Of LinkLabel)(form, "LinkLbl")
            ' LinkLabel has no PerformClick. Invoking its protected OnLinkClicked with the first
            ' link raises LinkClicked as a mouse click does.
            GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(link, New Object() {New LinkLabelLinkClickedEventArgs(link.Links(0))})
            Dim address As String = "http://www.license-shop.example/licenses_administration/buy-single-user-17-dollars.php?lang=AU"
            ' The test expects the browser start to fail. Answering the offer with OK is what puts
            ' the address on the clipboard.
            Assert.Equal({"*.*: The web browser could not be opened. Copy this address to the clipboard? " & address}, dialogs.Seen)
            Assert.Equal(address, Clipboard.GetText())
        End Using
    End Sub

    ''' <summary>Answers the file dialog with the file named, and every other dialog with OK.</summary>
    Private Shared Sub Pick(ByVal form As Form, ByVal file As String)
        ' A dialog with no ComboBox is taken as a plain message box and answered OK. The file
        ' dialog is told apart by its combo boxes.
        If Dialogs.All(Of ComboBox)(form).Count = 0 Then
            form.DialogResult = DialogResult.OK
            Return
        End If
        For Each box As ComboBox In Dialogs.All(Of ComboBox)(form)
            ' Only editable boxes take the path; drop-down-list boxes are left as they are.
            If box.DropDownStyle = ComboBoxStyle.DropDown Then box.Text = file
        Next
        ' Mnemonic ampersands are removed before comparing. If no Open button exists, First throws
        ' and the test fails inside the timer tick.
        Dialogs.All(Of Button)(form).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
    End Sub

    <Fact>
    Public Sub L6_InstallCopiesTheLicenceIntoTheUserFolder()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim installed As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "NexusNetwork.notepad", "userkey.notepad")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "userkey.v2.lic"), "licence")
        File.WriteAllText(Path.Combine(folder, "noextension"), "licence")
        ' The installed file is removed first, so the ReadAllText check below can only pass if
        ' this run copied it.
        File.Delete(installed)
        Transferred(True)
        Try
            Using dialogs As New Dialogs(Sub(f) Pick(f, Path.Combine(folder, "userkey.v2.lic"))), form As LicenseMgrForm = Dialogs.Opened()
                Dialogs.MenuItem(form, "menu_install_lic").PerformClick()
                ' Last is used because Seen also holds the transfer dialog from opening and the
                ' file dialog.
                Assert.Equal("Install a licence: The licence file was installed.", dialogs.Seen.Last())
            End Using
            Assert.Equal("licence", File.ReadAllText(installed))
            Assert.Contains("install a new user notepad form from file dialog: " & Path.Combine(folder, "userkey.v2.lic"), File.ReadAllText(LogFile))
            ' A file with no extension is picked second. The dialog that closes the install then
            ' has empty read text, instead of the success message.
            Using dialogs As New Dialogs(Sub(f) Pick(f, Path.Combine(folder, "noextension"))), form As LicenseMgrForm = Dialogs.Opened()
                Dialogs.MenuItem(form, "menu_install_lic").PerformClick()
                Assert.Equal("Install a licence: ", dialogs.Seen.Last())
            End Using
        Finally
            Transferred(False)
            File.Delete(installed)
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' The menu item starts disabled, as L1 asserts, so the test enables it to reach the handler's
    ''' own licence check.
    ''' </summary>
    <Fact>
    Public Sub L8_TransferStopsWithoutAValidLicence()
        Transferred(False)
        Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
            Dim transfer As ToolStripMenuItem = Dialogs.MenuItem(form, "TransferLicenseToolStripMenuItem")
            transfer.Enabled = True
            transfer.PerformClick()
            Assert.Equal({"License Manager: Install a valid licence key first."}, dialogs.Seen)
        End Using
    End Sub

    ''' <summary>
    ''' Worked values: after "wrong" the delay is 200, after "wrong again" it is 400, and after
    ''' "secret" it stays 400. The wait doubles on the second wrong code and the right code leaves
    ''' it unchanged.
    ''' </summary>
    <Fact>
    Public Sub PasswordDialogWaitsLongerAfterEachWrongCodeAndTakesTheRightOne()
        Dim tries As New List(Of Integer)
        Dim answer As Action(Of Form) =
            Sub(f)
                ' The answer runs once, from the Dialogs timer inside the dialog's modal loop, and
                ' types all three codes in turn before ShowDialog returns.
                Dim box As PasswordDialogBox = CType(f, PasswordDialogBox)
                For Each code As String In {"wrong", "wrong again", "secret"}
                    Dialogs.All(Of TextBox)(box)(0).Text = code
                    Dialogs.All(Of Button)(box).First(Function(b) b.Text = "OK").PerformClick()
                    tries.Add(box.expo_delay)
                Next
            End Sub
        Using dialogs As New Dialogs(answer), box As New PasswordDialogBox("secret")
            Assert.Equal(DialogResult.OK, box.ShowDialog())
            Assert.Equal({200, 400, 400}, tries)
        End Using
    End Sub

    ''' <summary>
    ''' No Dialogs instance is used, so the copy button is expected to open no modal dialog.
    ''' </summary>
    <Fact>
    Public Sub UrlFormCopiesItsAddress()
        Using box As New URLFrm
            box.URL = "https://licensing.example/ac.php?ber=1"
            box.Show()
            Dialogs.Find(Of Button)(box, "CopyBtn").PerformClick()
            Assert.Equal("https://licensing.example/ac.php?ber=1", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub L9_ReactivateRefusesTheKeyAndCancelDoesNothing()
        Transferred(False)
        Dim answer As Action(Of Form) =
            Sub(f)
                ' Only the reactivate dialog gets the key; every dialog, including the server
                ' refusal that follows, is answered OK.
                If f.Text = "Reactivate License" Then Dialogs.All(Of TextBox)(f)(0).Text = "KEY-1"
                f.DialogResult = DialogResult.OK
            End Sub
        Using dialogs As New Dialogs(answer), form As LicenseMgrForm = Dialogs.Opened()
            Dim reactivate As ToolStripMenuItem = Dialogs.MenuItem(form, "ReactivateLicenseToolStripMenuItem")
            reactivate.Enabled = True
            reactivate.PerformClick()
            Assert.StartsWith("Reactivate License: ", dialogs.Seen(0))
            Assert.Equal("License Manager: Gallavex license server not yet downloading key.  Please contact your administrator", dialogs.Seen(1))
            ' The log line joins the serial text and the typed key with ":".
            Assert.Contains("ISA make-up download failed.54F:0:0:0:KEY-1", File.ReadAllText(LogFile))
        End Using
        Using dialogs As New Dialogs(Sub(f) f.DialogResult = DialogResult.Cancel), form As LicenseMgrForm = Dialogs.Opened()
            Dim reactivate As ToolStripMenuItem = Dialogs.MenuItem(form, "ReactivateLicenseToolStripMenuItem")
            reactivate.Enabled = True
            reactivate.PerformClick()
            ' Cancelling the reactivate dialog must lead to no further dialog, so Seen holds just
            ' that one entry.
            Assert.Single(dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub L10_AboutShowsTheVersion()
        Transferred(False)
        Using dialogs As New Dialogs, form As LicenseMgrForm = Dialogs.Opened()
            Dialogs.MenuItem(form, "menu_about").PerformClick()
            Assert.Equal({"Fabrikam: 1.0.0.0"}, dialogs.Seen)
        End Using
    End Sub
End Class
