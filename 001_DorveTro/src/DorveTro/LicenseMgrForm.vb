' Manages license installation and the related registration and purchase steps in a Windows form.
' When shown with a confirmation code set, it reads the saved user name, organisation and feature
' bits and opens URLFrm with a URL built from them. ArgExtract splits a string into the shared arg
' array and sets argn. The install command copies a chosen file into the user's roaming
' application data location under a ".notepad" name, then refreshes the list through
' PopulateFile2. The link opens a purchase page and, if that fails, offers to copy its address to
' the clipboard.
Imports System.Web.HttpUtility
Imports System.IO
Imports System.Security.Cryptography
Imports System.Management
Imports System.Math
Imports System.DateTime
Imports Microsoft.Win32

Namespace DorveTro
Partial Public Class LicenseMgrForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Slots 1 to 10 hold the parts found by ArgExtract, and slot 0 is never written there.
    ''' </summary>
    Dim arg(10) As String
    ''' <summary>
    ''' Count of parts stored in arg by the last ArgExtract call.
    ''' </summary>
    Dim argn As Integer
    Dim confirmation_code As String
    Dim ali_user_name As String
    Dim ali_organisation As String
    Dim ali_feature_bits As Integer
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog


    Private Sub LicenseMgrForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Nothing is shown unless a confirmation code has been set. The three values below come
        ' from the "Nmans_Lic_Code"/"num1" settings, with key names read from resources.
        If Len(confirmation_code) > 0 Then

            ali_user_name = GetSetting("Nmans_Lic_Code", "num1", My.Resources.ali_user_name, "")
            ali_organisation = GetSetting("Nmans_Lic_Code", "num1", My.Resources.ali_organisation, "")
            ali_feature_bits = CInt(GetSetting("Nmans_Lic_Code", "num1", My.Resources.selected_license_feature_bits, ""))

            My.Forms.URLFrm.Text = Module1.LoadResstring(45)
            My.Forms.URLFrm.Message = Module1.LoadResstring(46)
            ' Each user value is URL-encoded, so spaces or ampersands in a name cannot break the
            ' query.
            My.Forms.URLFrm.URL = "" & Module1.GetLanguageCode() & "" & UrlEncode(ali_user_name) & "" & UrlEncode(ali_organisation) & "" & UrlEncode(ali_feature_bits.ToString) & "" & UrlEncode(confirmation_code)
            My.Forms.URLFrm.ShowDialog()

        End If

    End Sub


    ''' <summary>
    ''' Extract the arguments from the command line parameters
    ''' </summary>
    Sub ArgExtract(ByVal remaining As String, ByVal seperater As String)
        Dim n As Integer

        n = 1

        Do

            ' With a space separator, runs of spaces around parts are dropped on each pass.
            If seperater = " " Then
                remaining = Trim(remaining)
            End If

            If Strings.Left(remaining, 1) = Chr(34) Then

                If InStr(2, remaining, Chr(34)) <> 0 Then
                    arg(n) = Strings.Left(remaining, InStr(2, remaining, Chr(34)))
                    n = n + 1
                    ' A closing quote as the last character ends the input.
                    If InStr(2, remaining, Chr(34)) < Len(remaining) Then
                        remaining = Mid(remaining, InStr(2, remaining, Chr(34)) + 1)
                        ' The separator right after the closing quote ends the part, as in "a;b";c.
                        If Strings.Left(remaining, Len(seperater)) = seperater Then remaining = Mid(remaining, Len(seperater) + 1)
                    Else
                        remaining = ""
                    End If
                Else
                    arg(n) = remaining
                    remaining = ""
                    n = n + 1
                End If

            Else

                If InStr(remaining, seperater) > 0 Then
                    arg(n) = Strings.Left(remaining, InStr(remaining, seperater) - 1)
                    n = n + 1
                    remaining = Mid(remaining, InStr(remaining, seperater) + Len(seperater))
                Else
                    arg(n) = remaining
                    remaining = ""
                    n = n + 1
                End If

            End If

        Loop While Len(remaining) > 0

        arg(n) = remaining

        ' The loop only ends on an empty remainder, so this always takes the Else branch, giving
        ' argn = n - 1.
        If remaining <> "" Then
            argn = n
        Else
            argn = n - 1
        End If

        ' Clears slots left over from an earlier, longer call.
        For n = argn + 1 To 10
            arg(n) = ""
        Next

    End Sub


    ''' <summary>
    ''' Returns the roaming ApplicationData path with a fixed file name appended, not a bare folder.
    ''' </summary>
    Public Function GetNetworkNotepadUserApplicationDataFolder() As String

        Dim thisSpecialFolderPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        Dim FilePath As String = thisSpecialFolderPath & "\NexusNetwork.notepad"

        Return FilePath
    End Function


    Private Sub InstallALicenseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_install_lic.Click

        Dim FileToCopy As String

        OpenFileDialog1.Title = Replace(Module1.LoadResstring(16), "", "")
        OpenFileDialog1.InitialDirectory = Application.StartupPath
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = Replace(Module1.LoadResstring(17), "", "") & "|" & Module1.LoadResstring(17)
        OpenFileDialog1.DefaultExt = ""

        If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If


        FileToCopy = OpenFileDialog1.FileName

        ' A name without a dot is refused before it is cut at the first dot below.
        If Path.GetExtension(FileToCopy) = "" Then
            MessageBox.Show("", Module1.LoadResstring(16), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Takes the part after the last directory separator, then cuts it at the first dot. For
        ' example, "C:\x\my.lic.txt" becomes "my.notepad".
        Dim filename As String = Strings.Right(FileToCopy, Strings.Len(FileToCopy) - InStrRev(FileToCopy, Path.DirectorySeparatorChar))
        filename = Strings.Left(filename, InStr(filename, ".") - 1) & ".notepad"

        Dim Destfilename As String = GetNetworkNotepadUserApplicationDataFolder() & "\" & filename

        Try
            ' PopulateFile1 fills File1_lst, and each listed file is then moved to a name built
            ' from its path up to its last dot.
            PopulateFile1(GetNetworkNotepadUserApplicationDataFolder(), "NexusNetwork.notepad")

            For t As Integer = 0 To File1_lst.Items.Count - 1
                My.Computer.FileSystem.MoveFile(File1_lst.Items(t).ToString, Strings.Left(File1_lst.Items(t).ToString, InStrRev(File1_lst.Items(t).ToString, ".")) & "", True)
            Next

        Catch ex As Exception
            MessageBox.Show("", Module1.LoadResstring(16), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            ' AllDialogs shows the shell's progress and overwrite prompts. With DoNothing, a user
            ' cancel raises no exception.
            FileIO.FileSystem.CopyFile(FileToCopy, Destfilename, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)

            LogAction("install a new user notepad form from file dialog: " & FileToCopy)
            MessageBox.Show(Replace(Module1.LoadResstring(18), "", ""), Module1.LoadResstring(16), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Refreshes the displayed list so that the new file appears.
            PopulateFile2()
        Catch bexc As Exception
            LogAction("can't install new user notepad form from file dialog")
            MessageBox.Show(Module1.LoadResstring(32), Module1.LoadResstring(16), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub


    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_exit.Click
        End
    End Sub


    ''' <summary>
    ''' License registration form dealing buying a license through the website
    ''' </summary>
    Private Sub LinkLbl_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLbl.LinkClicked
        Dim str As String = "http://www.license-shop.example/licenses_administration/buy-single-user-17-dollars.php?lang=" & Module1.country_shortcode

        Try
            Process.Start(str)
        Catch

            ' Process.Start opens the address with the default handler. If that throws, the user
            ' sees the address and can press OK to copy it.
            If MessageBox.Show(Module1.LoadResstring(19) & str, Module1.LoadResstring(17), MessageBoxButtons.OKCancel, MessageBoxIcon.Error) = System.Windows.Forms.DialogResult.OK Then

                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(str)

            End If
        End Try

    End Sub

End Class
End Namespace
