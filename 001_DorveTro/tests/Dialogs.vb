Imports System.Reflection
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reads each modal dialog (message box, input box or form) that opens while it lives, as
''' "title: text", and answers it: OK unless the test says otherwise.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Seen As New List(Of String)
    ReadOnly answer As Action(Of Form)
    ReadOnly answered As New List(Of Form)
    WithEvents Ticker As New Timer With {.Interval = 50}

    Public Sub New(Optional ByVal answer As Action(Of Form) = Nothing)
        Me.answer = If(answer, Sub(f) f.DialogResult = DialogResult.OK)
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f) Then
                answered.Add(f)
                Seen.Add(f.Text & ": " & Message(f))
                answer(f)
            End If
        Next
    End Sub

    ''' <summary>A message box's text, or the texts of a form's controls.</summary>
    Public Shared Function Message(ByVal f As Form) As String
        Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If text IsNot Nothing Then Return CStr(text.GetValue(f))
        Return String.Join(" | ", f.Controls.Cast(Of Control).Select(Function(c) c.Text))
    End Function

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return All(Of T)(parent).FirstOrDefault(Function(c) c.Name = name)
    End Function

    ''' <summary>Every control of type T inside parent, at any depth.</summary>
    Public Shared Function All(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(All(Of T)(child))
        Next
        Return found
    End Function

    Public Shared Function MenuItem(ByVal form As Form, ByVal name As String) As ToolStripMenuItem
        Return CType(CType(form.MainMenuStrip.Items(0), ToolStripMenuItem).DropDownItems(name), ToolStripMenuItem)
    End Function

    ''' <summary>A licence manager window opened as the program opens it.</summary>
    Public Shared Function Opened() As LicenseMgrForm
        Dim form As New LicenseMgrForm
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
