Imports System
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography

Namespace DorveTro
    Module Module1


        Function GetNetworkNotepadCommonApplicationDataFolder() As String

            ' The result ends with a backslash, so callers append file names directly.
            GetNetworkNotepadCommonApplicationDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + ("\Network Notepad\")
        End Function

        ''' <summary>
        ''' Holds 62 slots, indices 0 to 61, each Nothing until filled.
        ''' </summary>
        Public memresstring As Object = New String(61) {}
        Public country_shortcode
        Public lang

        Public Function LoadResstring(myindex As Integer) As String
            ' An index outside 0 to 61 throws IndexOutOfRangeException.
            LoadResstring = memresstring(myindex)
        End Function

        Function GetWebsitePath() As String

            Dim website As String = "https://www.website.example"
            website = website + ("/linkupdate.aspx")

            Return website

        End Function

        Public Sub BrowseTo(ByVal f)
            Process.Start(CStr(f))

        End Sub


    End Module
End Namespace
