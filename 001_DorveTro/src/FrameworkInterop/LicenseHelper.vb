' Checks a license file in a folder against an expected template and, if it passes, makes it this
' license provider's active license. A non-empty file name without "*" is checked directly. An
' empty or wildcard name makes the code search the folder and try each matching file in turn. Each
' file is loaded with the template's key and its key bytes are compared with the template's. A
' hardware-locked license must also pass a machine-key match or, when its key is empty, an
' adapter-list comparison. On acceptance the previous active license is released, the new one
' replaces it, and the file's contents are read into a shared field.
Imports System.IO
Imports App.Hardware

Namespace FrameworkInterop
Partial Class LicenseHelper
    Inherits System.ComponentModel.LicenseProvider

    ''' <summary>
    ''' Holds the currently accepted Invoker. Each acceptance releases whatever was here before and
    ''' stores the new license, so at most one loaded license is kept by an instance.
    ''' </summary>
    Private _activeLicense As Object
    ''' <summary>
    ''' The comparison values here and below are Shared and are recomputed for every hardware-locked
    ''' license checked. Any instance therefore sees the values left by the most recent check.
    ''' </summary>
    Private Shared DefaultKey As Object
    ''' <summary>
    ''' KeyHashA through KeyHashG are each computed from the four MachineOption values of the
    ''' license being checked, so they differ from one license file to the next.
    ''' </summary>
    Private Shared KeyHashA As Object
    Private Shared KeyHashB As Object
    Private Shared KeyHashC As Object
    Private Shared KeyHashD As Object
    Private Shared KeyHashE As Object
    Private Shared KeyHashF As Object
    Private Shared KeyHashG As Object
    ''' <summary>
    ''' Holds this machine's IP address string, or KeyHashF's value when the address comes back as
    ''' 0.0.0.0.
    ''' </summary>
    Private Shared KeyHashH As Object
    ''' <summary>
    ''' Shared result of ReadLicenseFile for the most recently accepted file. It keeps its old value
    ''' if that read throws.
    ''' </summary>
    Private Shared _loadedLicense As Object

    ''' <summary>
    ''' Returns True only after a license has been accepted and stored in _activeLicense. Every
    ''' rejection returns False, and the fixed-name path first releases the license it loaded. The
    ''' attribute stops the JIT from inlining this method into its callers.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function TryLoadLicense(ByVal template As AdapterHelpers.Invoker, ByVal folder As String) As Boolean
        Dim license As AdapterHelpers.Invoker
        Dim valid As Boolean
        Dim i As Integer
        ' A non-empty name with no "*" names exactly one file. An empty name or a wildcard falls
        ' through to the directory search in the Else branch.
        If DirectCast(template.FileName, String).Length > 0 AndAlso DirectCast(template.FileName, String).IndexOf("*") < 0 Then
            ' The full path joins folder, a resource string and the file name. The same
            ' concatenation is rebuilt later when the accepted file is read.
            If System.IO.File.Exists(folder + ResourceLookup.BufferFactory.GetString(1594) + DirectCast(template.FileName, String)) = True Then
                Try
                    license = New AdapterHelpers.Invoker()
                    ' Loading uses the template's Key and passes the template itself. Any
                    ' exception from here to the end of the checks reaches the outer Catch and
                    ' gives False.
                    license.Load(folder + ResourceLookup.BufferFactory.GetString(1594) + DirectCast(template.FileName, String), template.Key, template)
                    valid = True
                    ' The index range comes from the loaded license's key length, and each byte is
                    ' compared with the template's byte at the same index. A mismatch clears
                    ' valid, but the loop still runs to the end. If the template's bytes are
                    ' fewer, the indexing throws and the outer Catch returns False.
                    For i = 0 To CType(license.KeyInfo, AdapterHelpers.ResultHolder).GetBytes().Length - 1
                        If CType(license.KeyInfo, AdapterHelpers.ResultHolder).GetBytes()(i) <> CType(template.KeyInfo, AdapterHelpers.ResultHolder).GetBytes()(i) Then
                            valid = False
                        End If
                    Next
                    ' Keys shorter than 32 bytes are refused even when every byte matched. For
                    ' example, a 16-byte key equal to the template's first 16 bytes still fails
                    ' here. This also stops an empty key from passing the loop above with zero
                    ' iterations.
                    If CType(license.KeyInfo, AdapterHelpers.ResultHolder).GetBytes().Length < 32 Then
                        valid = False
                    End If
                    If valid = False Then
                        license.Release()
                        Return False
                    End If
                    ' A license that is not hardware-locked skips all machine checks and goes
                    ' straight to acceptance at the end of the Try.
                    If license.IsHardwareLocked = True Then
                        ' All comparison values are refreshed from this license's machine options
                        ' before any comparison, so no value from an earlier license is reused.
                        DefaultKey = AdapterHelpers.ColorConverter.GetDefaultKey()
                        KeyHashA = AdapterHelpers.ColorConverter.GetKeyHashA(license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4)
                        KeyHashB = AdapterHelpers.ColorConverter.GetKeyHashB(license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4)
                        KeyHashC = AdapterHelpers.ColorConverter.GetKeyHashC(license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4)
                        KeyHashD = AdapterHelpers.ColorConverter.GetKeyHashD(license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4)
                        KeyHashE = AdapterHelpers.ColorConverter.GetKeyHashE(license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4)
                        KeyHashF = AdapterHelpers.ColorConverter.GetKeyHashF(license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4)
                        KeyHashG = AdapterHelpers.ColorConverter.GetKeyHashG(license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4)
                        KeyHashH = AdapterHelpers.ColorConverter.GetIpAddress()
                        ' After this substitution, the KeyHashH comparison repeats the KeyHashF
                        ' comparison.
                        If DirectCast(KeyHashH, String) = "0.0.0.0" Then KeyHashH = KeyHashF
                        ' Without an adapter list, acceptance rests only on the machine key, and
                        ' an empty machine key is rejected.
                        If IsNothing(license.AdapterList) Then
                            If DirectCast(license.MachineKey, String).Length > 0 Then
                                ' The machine key is accepted if MatchesKey accepts it, or if its
                                ' text equals any one of the ten computed values. Matching a
                                ' single value is enough.
                                If AdapterHelpers.ColorConverter.MatchesKey(license.MachineKey, license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4) OrElse DefaultKey.ToString() = license.MachineKey.ToString() OrElse KeyHashA.ToString() = license.MachineKey.ToString() OrElse KeyHashB.ToString() = license.MachineKey.ToString() OrElse KeyHashC.ToString() = license.MachineKey.ToString() OrElse KeyHashD.ToString() = license.MachineKey.ToString() OrElse KeyHashE.ToString() = license.MachineKey.ToString() OrElse KeyHashF.ToString() = license.MachineKey.ToString() OrElse KeyHashG.ToString() = license.MachineKey.ToString() OrElse KeyHashH.ToString() = license.MachineKey.ToString() Then
                                    ' The old license is released before the reference is
                                    ' overwritten, so it is not left loaded without an owner.
                                    If Not _activeLicense Is Nothing Then
                                        DirectCast(_activeLicense, AdapterHelpers.Invoker).Release()
                                    End If
                                    _activeLicense = license
                                    Try
                                        ' A failed file read is swallowed, so acceptance still
                                        ' returns True while _loadedLicense keeps its previous
                                        ' value.
                                        _loadedLicense = ReadLicenseFile(folder + ResourceLookup.BufferFactory.GetString(1594) + DirectCast(template.FileName, String))
                                    Catch : End Try
                                    Return True
                                Else
                                    license.Release()
                                    Return False
                                End If
                            Else
                                license.Release()
                                Return False
                            End If
                        Else
                            ' When an adapter list exists, a non-empty machine key is still
                            ' checked exactly as above. The adapter list is only compared when the
                            ' machine key is empty.
                            If DirectCast(license.MachineKey, String).Length > 0 Then
                                If AdapterHelpers.ColorConverter.MatchesKey(license.MachineKey, license.MachineOption1, license.MachineOption2, license.MachineOption3, license.MachineOption4) OrElse DefaultKey.ToString() = license.MachineKey.ToString() OrElse KeyHashA.ToString() = license.MachineKey.ToString() OrElse KeyHashB.ToString() = license.MachineKey.ToString() OrElse KeyHashC.ToString() = license.MachineKey.ToString() OrElse KeyHashD.ToString() = license.MachineKey.ToString() OrElse KeyHashE.ToString() = license.MachineKey.ToString() OrElse KeyHashF.ToString() = license.MachineKey.ToString() OrElse KeyHashG.ToString() = license.MachineKey.ToString() OrElse KeyHashH.ToString() = license.MachineKey.ToString() Then
                                    If Not _activeLicense Is Nothing Then
                                        DirectCast(_activeLicense, AdapterHelpers.Invoker).Release()
                                    End If
                                    _activeLicense = license
                                    Try
                                        _loadedLicense = ReadLicenseFile(folder + ResourceLookup.BufferFactory.GetString(1594) + DirectCast(template.FileName, String))
                                    Catch : End Try
                                    Return True
                                Else
                                    license.Release()
                                    Return False
                                End If
                            Else
                                ' Collects this machine's adapters and compares them position by
                                ' position with the list stored in the license, so entries must
                                ' also appear in the same order.
                                Dim cExpV As AdapterHelpers.StringCollector = AdapterHelpers.CollectAdapters()
                                ' A different number of adapters rejects the license at once. For
                                ' example, two adapters here against three stored gives False.
                                If cExpV.GetItems().Count <> CType(license.AdapterList, AdapterHelpers.StringCollector).GetItems().Count Then
                                    license.Release()
                                    Return False
                                End If
                                For i = 0 To cExpV.GetItems().Count - 1
                                    Dim eExpN As AdapterHelpers.ItemFinder = cExpV.GetItems().GetAt(i)
                                    Dim fExpN As AdapterHelpers.ItemFinder = CType(license.AdapterList, AdapterHelpers.StringCollector).GetItems().GetAt(i)
                                    ' Each entry must have the same number of values and the same
                                    ' trimmed name as its counterpart.
                                    If eExpN.ValueCount() <> fExpN.ValueCount() Then
                                        license.Release()
                                        Return False
                                    End If
                                    If eExpN.Name.Trim().ToString() <> fExpN.Name.Trim().ToString() Then
                                        license.Release()
                                        Return False
                                    End If
                                    For j As Integer = 0 To eExpN.ValueCount() - 1
                                        ' A value pair is skipped when either side's text is
                                        ' Nothing. Otherwise the trimmed texts must be equal. For
                                        ' example, " eth0 " and "eth0" match.
                                        If eExpN.GetValue(j).Text() IsNot Nothing AndAlso fExpN.GetValue(j).Text() IsNot Nothing Then
                                            If eExpN.GetValue(j).Text().Trim().ToString() <> fExpN.GetValue(j).Text().Trim().ToString() Then
                                                license.Release()
                                                Return False
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    End If
                    ' Reached by licenses that are not hardware-locked and by ones whose adapter
                    ' list matched in full.
                    If Not _activeLicense Is Nothing Then
                        DirectCast(_activeLicense, AdapterHelpers.Invoker).Release()
                    End If
                    _activeLicense = license
                    Try
                        _loadedLicense = ReadLicenseFile(folder + ResourceLookup.BufferFactory.GetString(1594) + DirectCast(template.FileName, String))
                    Catch : End Try
                    Return True
                Catch
                    ' Any exception while loading or checking makes the fixed-name path return
                    ' False.
                    Return False
                End Try
            Else
                ' The named file does not exist in the folder.
                Return False
            End If
        Else
            ' An empty name searches with a resource-string pattern, while a wildcard name is used
            ' as the search pattern itself.
            Dim rdp As String = ResourceLookup.BufferFactory.GetString(1734)
            If DirectCast(template.FileName, String).Length > 0 Then rdp = DirectCast(template.FileName, String)
            ' Directory.GetFiles searches only the top level of folder. With no matches the loop
            ' does not run and the method falls through to False.
            Dim Filez = Directory.GetFiles(folder, rdp)
            ' Candidates are tried in the order GetFiles returns them, and the first one accepted
            ' wins.
            For i = 0 To Filez.Length - 1
                Try
                    Dim candidate = New AdapterHelpers.Invoker()
                    candidate.Load(Filez(i), template.Key, template)
                    Dim candidateValid = True
                    ' Same byte comparison as the fixed-name path, with the index range taken from
                    ' the candidate's key length.
                    For u = 0 To CType(candidate.KeyInfo, AdapterHelpers.ResultHolder).GetBytes().Length - 1
                        If CType(template.KeyInfo, AdapterHelpers.ResultHolder).GetBytes()(u) <> CType(candidate.KeyInfo, AdapterHelpers.ResultHolder).GetBytes()(u) Then
                            candidateValid = False
                        End If
                    Next
                    If CType(candidate.KeyInfo, AdapterHelpers.ResultHolder).GetBytes().Length < 32 Then
                        candidateValid = False
                    End If
                    ' A key mismatch or a short key moves on to the next file instead of ending
                    ' the search.
                    If candidateValid = False Then
                        candidate.Release()
                        Continue For
                    End If
                    ' From here the hardware checks mirror the fixed-name path. A failed
                    ' machine-key or adapter check returns False for the whole search, and the
                    ' remaining files are not tried.
                    If candidate.IsHardwareLocked = True Then
                        DefaultKey = AdapterHelpers.ColorConverter.GetDefaultKey()
                        KeyHashA = AdapterHelpers.ColorConverter.GetKeyHashA(candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4)
                        KeyHashB = AdapterHelpers.ColorConverter.GetKeyHashB(candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4)
                        KeyHashC = AdapterHelpers.ColorConverter.GetKeyHashC(candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4)
                        KeyHashD = AdapterHelpers.ColorConverter.GetKeyHashD(candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4)
                        KeyHashE = AdapterHelpers.ColorConverter.GetKeyHashE(candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4)
                        KeyHashF = AdapterHelpers.ColorConverter.GetKeyHashF(candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4)
                        KeyHashG = AdapterHelpers.ColorConverter.GetKeyHashG(candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4)
                        KeyHashH = AdapterHelpers.ColorConverter.GetIpAddress()
                        If DirectCast(KeyHashH, String) = "0.0.0.0" Then KeyHashH = KeyHashF
                        If IsNothing(candidate.AdapterList) Then
                            If DirectCast(candidate.MachineKey, String).Length > 0 Then
                                If AdapterHelpers.ColorConverter.MatchesKey(candidate.MachineKey, candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4) OrElse DefaultKey.ToString() = candidate.MachineKey.ToString() OrElse KeyHashA.ToString() = candidate.MachineKey.ToString() OrElse KeyHashB.ToString() = candidate.MachineKey.ToString() OrElse KeyHashC.ToString() = candidate.MachineKey.ToString() OrElse KeyHashD.ToString() = candidate.MachineKey.ToString() OrElse KeyHashE.ToString() = candidate.MachineKey.ToString() OrElse KeyHashF.ToString() = candidate.MachineKey.ToString() OrElse KeyHashG.ToString() = candidate.MachineKey.ToString() OrElse KeyHashH.ToString() = candidate.MachineKey.ToString() Then
                                    If Not _activeLicense Is Nothing Then
                                        DirectCast(_activeLicense, AdapterHelpers.Invoker).Release()
                                    End If
                                    _activeLicense = candidate
                                    Try
                                        ' Reads the candidate's own path from the search results
                                        ' rather than rebuilding it from the template name.
                                        _loadedLicense = ReadLicenseFile(Filez(i))
                                    Catch : End Try
                                    Return True
                                Else
                                    candidate.Release()
                                    Return False
                                End If
                            Else
                                candidate.Release()
                                Return False
                            End If
                        Else
                            If DirectCast(candidate.MachineKey, String).Length > 0 Then
                                If AdapterHelpers.ColorConverter.MatchesKey(candidate.MachineKey, candidate.MachineOption1, candidate.MachineOption2, candidate.MachineOption3, candidate.MachineOption4) OrElse DefaultKey.ToString() = candidate.MachineKey.ToString() OrElse KeyHashA.ToString() = candidate.MachineKey.ToString() OrElse KeyHashB.ToString() = candidate.MachineKey.ToString() OrElse KeyHashC.ToString() = candidate.MachineKey.ToString() OrElse KeyHashD.ToString() = candidate.MachineKey.ToString() OrElse KeyHashE.ToString() = candidate.MachineKey.ToString() OrElse KeyHashF.ToString() = candidate.MachineKey.ToString() OrElse KeyHashG.ToString() = candidate.MachineKey.ToString() OrElse KeyHashH.ToString() = candidate.MachineKey.ToString() Then
                                    If Not _activeLicense Is Nothing Then
                                        DirectCast(_activeLicense, AdapterHelpers.Invoker).Release()
                                    End If
                                    _activeLicense = candidate
                                    Try
                                        _loadedLicense = ReadLicenseFile(Filez(i))
                                    Catch : End Try
                                    Return True
                                Else
                                    candidate.Release()
                                    Return False
                                End If
                            Else
                                ' The adapter loop uses z because i is still counting the outer
                                ' file loop.
                                Dim cExpV As AdapterHelpers.StringCollector = AdapterHelpers.CollectAdapters()
                                If cExpV.GetItems().Count <> CType(candidate.AdapterList, AdapterHelpers.StringCollector).GetItems().Count Then
                                    candidate.Release()
                                    Return False
                                End If
                                For z = 0 To cExpV.GetItems().Count - 1
                                    Dim eExpN As AdapterHelpers.ItemFinder = cExpV.GetItems().GetAt(z)
                                    Dim fExpN As AdapterHelpers.ItemFinder = CType(candidate.AdapterList, AdapterHelpers.StringCollector).GetItems().GetAt(z)
                                    If eExpN.ValueCount() <> fExpN.ValueCount() Then
                                        candidate.Release()
                                        Return False
                                    End If
                                    If eExpN.Name.Trim().ToString() <> fExpN.Name.Trim().ToString() Then
                                        candidate.Release()
                                        Return False
                                    End If
                                    For j As Integer = 0 To eExpN.ValueCount() - 1
                                        If eExpN.GetValue(j).Text() IsNot Nothing AndAlso fExpN.GetValue(j).Text() IsNot Nothing Then
                                            If eExpN.GetValue(j).Text().Trim().ToString() <> fExpN.GetValue(j).Text().Trim().ToString() Then
                                                candidate.Release()
                                                Return False
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    End If
                    If Not _activeLicense Is Nothing Then
                        DirectCast(_activeLicense, AdapterHelpers.Invoker).Release()
                    End If
                    ' The accepted candidate replaces the previous active license, which has just
                    ' been released.
                    _activeLicense = candidate
                    Try
                        _loadedLicense = ReadLicenseFile(Filez(i))
                    Catch : End Try
                    Return True
                Catch
                    ' An exception while loading or checking one candidate skips to the next file
                    ' instead of failing the search.
                    Continue For
                End Try
            Next
        End If
        ' Reached when the search loop ends without accepting any file.
        Return False
    End Function

End Class
End Namespace
