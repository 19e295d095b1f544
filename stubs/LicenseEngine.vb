' Stand-in for the licence engine (FrameworkInterop.LicenseHelper and App.Hardware.AdapterHelpers,
' which stay out of the build), compiled into the licence manager. Like a licence server stand-in
' it verifies nothing: every licence file, key and confirmation code is refused, so the program
' stays unlicensed. Only the hardware ID is real: it is made from this machine's network adapters.
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Text

Namespace FrameworkInterop
Partial Class LicenseHelper

    ''' <summary>
    ''' The hardware ID: the first 24 hex digits of a SHA-256 hash of the adapters' physical
    ''' addresses, so it never holds "~".
    ''' </summary>
    Friend Shared Function mnXVjhLkuzfP() As String
        Dim addresses As New StringBuilder
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            addresses.Append(adapter.GetPhysicalAddress().ToString())
        Next
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.ASCII.GetBytes(addresses.ToString()))).Replace("-", "").Substring(0, 24)
        End Using
    End Function

    ''' <summary>A confirmation code is refused.</summary>
    Friend Shared Function ZrRNvHlikiwq(ByVal hardwareID As String, ByVal confirmationCode As String) As Boolean
        Return False
    End Function

    ''' <summary>A licence file is refused: the manager stays unlicensed.</summary>
    Friend Sub av7xEN2qhZ(ByVal license() As Byte)
        Licensing.LicenseManager2.Licensed = False
    End Sub

    ''' <summary>A licence key is refused.</summary>
    Friend Shared Function goi348hf283zrnAR(ByVal code As String) As Boolean
        Return False
    End Function

End Class
End Namespace

Namespace App.Hardware
Partial Friend NotInheritable Class AdapterHelpers

    ''' <summary>The engine's licence text is not part of the stand-in: it has none.</summary>
    Friend Shared Function rJG1xOIUoA(ByVal licensedVersion As Boolean, ByVal upgradeVersion As Boolean, ByVal usingEvaluation As Boolean, ByVal stayUnlicensed As Boolean) As String
        Return ""
    End Function

End Class
End Namespace
