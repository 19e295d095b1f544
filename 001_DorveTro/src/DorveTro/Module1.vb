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
        Dim language_code As String

        ''' <summary>
        ''' Loads the texts of the language lang into the slots from lang.lng beside the program.
        ''' Each line is index=text; the keys code and country give the language code and the
        ''' country short code.
        ''' </summary>
        Public Sub InitSheet()
            Dim parts() As String
            For Each line As String In IO.File.ReadAllLines(IO.Path.Combine(My.Application.Info.DirectoryPath, lang & ".lng"))
                parts = line.Split(New Char() {"="c}, 2)
                If parts.Length > 1 Then
                    Select Case parts(0)
                        Case "code"
                            language_code = parts(1)
                        Case "country"
                            country_shortcode = parts(1)
                        Case Else
                            memresstring(CInt(parts(0))) = parts(1)
                    End Select
                End If
            Next
        End Sub

        Public Function GetLanguageCode() As String
            Return language_code
        End Function

        ''' <summary>
        ''' GetSetting that answers the default where nothing can be read.
        ''' </summary>
        Public Function LoadRegistryString(ByVal app As String, ByVal section As String, ByVal key As String, ByVal default_value As String) As String
            Try
                Return GetSetting(app, section, key, default_value)
            Catch ex As Exception
                Return default_value
            End Try
        End Function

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
