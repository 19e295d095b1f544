Imports System.IO
Imports Xunit

''' <summary>The jobs that end the program, run as a process through the probe.</summary>
Public Class ProcessTests
    Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' Runs the licence manager with args until it ends, and returns what it printed. (Its exit code
    ''' is not read: after End, Mono's finalizer of the never-shown window may crash in LinkLabel.)
    ''' </summary>
    Private Shared Function Run(ByVal args As String, Optional ByVal menu As String = "") As String
        Dim info As New ProcessStartInfo("mono", Path.Combine(Folder, "AppProbe.exe") & " " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("APP_PROBE_MENU") = menu
        Using program As Process = Process.Start(info)
            Dim output As String = program.StandardOutput.ReadToEnd()
            Assert.True(program.WaitForExit(60000), "the program ends")
            Return output
        End Using
    End Function

    <Fact>
    Public Sub L10_ExitEndsTheProgram()
        JobTests.Transferred(False)
        Assert.Equal("", Run("", "menu_exit"))
    End Sub

    <Fact>
    Public Sub L11_KeyFileOnTheCommandLineIsInstalledInTheProgramFolder()
        JobTests.Transferred(False)
        Dim source As String = Path.Combine(Path.GetTempPath(), "cmdkey.lic")
        Dim installed As String = Path.Combine(Folder, "cmdkey.lic")
        File.WriteAllText(source, "key")
        Try
            Assert.Equal("dialog: License Manager Error: Installing the licence key. Copying " & source & " to " & installed & vbLf &
                         "dialog: License Manager Error: The licence key was installed." & vbLf, Run("""" & source & """"))
            Assert.Equal("key", File.ReadAllText(installed))
            Assert.Equal("dialog: License Manager Error: Installing the licence key. Copying /nowhere/missing.lic to " & Path.Combine(Folder, "missing.lic") & vbLf &
                         "dialog: License Manager Error: The licence key could not be read or copied." & vbLf, Run("/nowhere/missing.lic"))
        Finally
            File.Delete(source)
            File.Delete(installed)
        End Try
    End Sub
End Class
