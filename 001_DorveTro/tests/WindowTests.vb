Imports System.Reflection
Imports Xunit

''' <summary>L1: the window opens with its texts, the hardware ID and the licence state.</summary>
Public Class WindowTests

    ''' <summary>
    ''' The window is opened without Dialogs, so this test needs no dialog at opening. It relies on
    ''' no stored transfer being left by another test; the assembly attribute in Dialogs.vb runs
    ''' tests one at a time, and the transfer tests clear their setting in Finally.
    ''' </summary>
    <Fact>
    Public Sub L1_WindowOpensWithItsTextsHardwareIdAndUnlicensedState()
        Using form As LicenseMgrForm = Dialogs.Opened()
            Assert.Equal("License Manager", form.Text)
            For Each name As String In {"GroupBox1", "user_name_lbl", "org_name_lbl", "hid_lbl", "lic_opt_lbl", "order_multiple_lbl", "auto_update_dis_chk", "CopyAllBtn", "CopyHIDBtn", "SaveBtn", "BuyNowBtn", "LinkLbl"}
                ' Find searches at any depth. A missing control makes .Text throw, so a renamed
                ' control fails here as well as an empty text.
                Assert.NotEqual("", Dialogs.Find(Of Control)(form, name).Text)
            Next
            For Each item As ToolStripItem In CType(form.MainMenuStrip.Items(0), ToolStripMenuItem).DropDownItems
                Assert.NotEqual("", item.Text)
            Next
            Assert.Equal("File", form.MainMenuStrip.Items(0).Text)
            ' The hardware ID must be exactly 24 characters, all digits or uppercase A to F.
            Assert.Matches("^[0-9A-F]{24}$", Dialogs.Find(Of TextBox)(form, "hardware_id_txt").Text)
            Assert.True(Dialogs.Find(Of Button)(form, "BuyNowBtn").Enabled)
            Assert.False(Dialogs.MenuItem(form, "TransferLicenseToolStripMenuItem").Enabled)
        End Using
    End Sub
End Class

''' <summary>The rules that Load rests on.</summary>
Public Class LoadRuleTests
    ''' <summary>
    ''' xUnit makes a new instance of the class for each Fact, so each test gets its own never-shown
    ''' form.
    ''' </summary>
    ReadOnly form As New LicenseMgrForm

    ''' <summary>
    ''' Both fields are private and read by reflection. arg(0) is skipped, and the argn pieces start
    ''' at index 1.
    ''' </summary>
    Private Function Parts() As String()
        Dim arg As String() = CType(GetType(LicenseMgrForm).GetField("arg", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), String())
        Dim argn As Integer = CInt(GetType(LicenseMgrForm).GetField("argn", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
        Return arg.Skip(1).Take(argn).ToArray()
    End Function

    <Fact>
    Public Sub ArgExtractSplitsOnSeparatorsAndQuotes()
        form.ArgExtract("Unknown", "=")
        Assert.Equal({"Unknown"}, Parts())
        ' Worked split: "a=b==c=" gives a, b, an empty piece between the two "=" signs, and c. The
        ' trailing "=" adds no piece.
        form.ArgExtract("a=b==c=", "=")
        Assert.Equal({"a", "b", "", "c"}, Parts())
        form.ArgExtract("key::value", "::")
        Assert.Equal({"key", "value"}, Parts())
        ' Outer spaces are dropped, quotes are kept in the piece, and a space inside quotes does
        ' not split. An unclosed quote runs to the end of the input.
        form.ArgExtract("  ""a b"" c  ", " ")
        Assert.Equal({"""a b""", "c"}, Parts())
        form.ArgExtract("""a b", " ")
        Assert.Equal({"""a b"}, Parts())
        ' An empty input still gives one empty piece, so argn is 1 here.
        form.ArgExtract("", " ")
        Assert.Equal({""}, Parts())
        ' Every slot from arg(2) on is empty after the last call, so each call clears what a
        ' longer earlier split left behind.
        Assert.All(CType(GetType(LicenseMgrForm).GetField("arg", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), String()).Skip(2), Sub(a) Assert.Equal("", a))
    End Sub

    <Fact>
    Public Sub SerialNumberComesFromTheStoredValues()
        Try
            DeleteSetting("Nmans_Lic_Code")
        Catch ex As ArgumentException
        End Try
        ' Each expected string is taken as given. The stored num1 text reappears unchanged at the
        ' end, storing num3 changes only the second part from 5 to 8005, and the first part
        ' changes once any value is stored.
        Assert.Equal("54F:0:0:0", form.serialno())
        SaveSetting("Nmans_Lic_Code", "num1", "num1", "1A:2B")
        SaveSetting("Nmans_Lic_Code", "num1", "num2", "5")
        Assert.Equal("580:5:1A:2B", form.serialno())
        SaveSetting("Nmans_Lic_Code", "num1", "num3", "1")
        Assert.Equal("580:8005:1A:2B", form.serialno())
        DeleteSetting("Nmans_Lic_Code")
    End Sub
End Class
