' Test helper: runs the licence manager's own start (My.Application with LicenseMgrForm as the
' main form) with this process's command line. It prints each modal dialog that opens as
' "dialog: title: text" and answers it with OK, and once the window is shown it clicks the File
' menu item that APP_PROBE_MENU names.
Module AppProbe
    ReadOnly answered As New List(Of Form)
    Dim clicked As Boolean

    <STAThread()> _
    Sub Main(ByVal args As String())
        Dim timer As New System.Threading.Timer(AddressOf Tick, Nothing, 300, 100)
        GetType(DorveTro.LicenseMgrForm).Assembly.EntryPoint.Invoke(Nothing, New Object() {args})
    End Sub

    Private Sub Tick(ByVal state As Object)
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                f.BeginInvoke(New MethodInvoker(Sub() Look(f)))
            Next
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub Look(ByVal f As Form)
        If f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f) Then
            answered.Add(f)
            Dim text As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Console.WriteLine("dialog: " & f.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(f))))
            f.DialogResult = DialogResult.OK
        ElseIf TypeOf f Is DorveTro.LicenseMgrForm AndAlso f.Visible AndAlso Not clicked Then
            clicked = True
            Dim menu As String = Environment.GetEnvironmentVariable("APP_PROBE_MENU")
            If menu <> "" Then CType(CType(f.MainMenuStrip.Items(0), ToolStripMenuItem).DropDownItems(menu), ToolStripMenuItem).PerformClick()
        End If
    End Sub
End Module
