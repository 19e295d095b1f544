Imports System.Management

Namespace App.Hardware
    Partial Friend NotInheritable Class AdapterHelpers
        ''' <summary>
        ''' Each cached value pairs with a loaded flag. The flag is set before the query runs, so a
        ''' query is tried once per process, including one that fails or finds nothing.
        ''' </summary>
        Private Shared _cachedSerial As Object
        Private Shared _serialLoaded As Boolean
        Private Shared _cachedBoardId As Object
        Private Shared _boardIdLoaded As Boolean
        Private Shared _cachedUuid As Object
        Private Shared _uuidLoaded As Boolean

        ''' <summary>
        ''' Tries a direct value on a qualifying adapter first. Otherwise it uses a configured
        ''' address from the adapters collected along the way. It returns an empty string when
        ''' neither exists or the query throws.
        ''' </summary>
        Private Shared Function GetHardwareSerial() As String
            Dim isMatch As Boolean

            If _serialLoaded Then
                Return CStr(_cachedSerial)
            End If

            ' This is set ahead of the Try block so that a throwing query is not repeated on later
            ' calls.
            _serialLoaded = True

            Try
                Dim adapterIds As New ArrayList()

                For Each adapter As ManagementObject In New ManagementObjectSearcher(StringResources.Strings2.GetString(10054)).Get()
                    If adapter(StringResources.Strings2.GetString(10116)) Is Nothing Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10002)) Is Nothing Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10002)).ToString() = StringResources.Strings2.GetString(10032) Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10002)).ToString() = StringResources.Strings2.GetString(10042) Then
                        Continue For
                    End If

                    isMatch = True

                    If adapter(StringResources.Strings2.GetString(9958)) IsNot Nothing AndAlso adapter(StringResources.Strings2.GetString(9958)).ToString() = StringResources.Strings2.GetString(10136) Then
                        isMatch = False
                    End If

                    If Not isMatch Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10170)) IsNot Nothing Then
                        Dim value As Object = adapter(StringResources.Strings2.GetString(10170))

                        ' The direct value must not be blank and must not start with control
                        ' character code 31. The first adapter that passes is returned at once,
                        ' even if earlier adapters are waiting in the fallback list.
                        If value IsNot Nothing AndAlso value.ToString().Trim() <> String.Empty AndAlso value.ToString().Chars(0) <> Convert.ToChar(31) Then
                            _cachedSerial = value.ToString().Trim()
                            Return CStr(_cachedSerial)
                        End If
                    End If

                    ' Only adapters that passed every filter but had no usable direct value reach
                    ' the fallback list.
                    adapterIds.Add(adapter(StringResources.Strings2.GetString(10116)).ToString())
                Next

                ' This collection is queried once and enumerated again for each collected adapter
                ' id.
                Dim configurations As ManagementObjectCollection = New ManagementObjectSearcher(StringResources.Strings2.GetString(10198)).Get()

                ' The outer loop keeps adapter order, so the earliest collected adapter with a
                ' usable address wins.
                For Each adapterId As String In adapterIds
                    For Each configuration As ManagementObject In configurations
                        If configuration(StringResources.Strings2.GetString(10268)) Is Nothing Then
                            Continue For
                        End If

                        If configuration(StringResources.Strings2.GetString(10268)).ToString() <> adapterId Then
                            Continue For
                        End If

                        If configuration(StringResources.Strings2.GetString(10170)) Is Nothing Then
                            Continue For
                        End If

                        Dim address As Object = configuration(StringResources.Strings2.GetString(10170))

                        If address Is Nothing Then
                            ' Exit For gives up on this adapter and moves to the next id. The
                            ' Continue For checks above keep searching the same adapter's
                            ' configurations.
                            Exit For
                        End If

                        If address.ToString() = String.Empty Then
                            Exit For
                        End If

                        If address.ToString().Chars(0) = Convert.ToChar(31) Then
                            Exit For
                        End If

                        ' The fallback path also strips a resource string after trimming. A direct
                        ' value is only trimmed, so the two paths can format results differently.
                        _cachedSerial = address.ToString().Trim().Replace(StringResources.Strings2.GetString(1312), "")
                        Return CStr(_cachedSerial)
                    Next
                Next
            Catch
                ' The empty result is cached and the loaded flag is already set, so the failure
                ' sticks for the process lifetime.
                _cachedSerial = ""
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' This has the same two-pass lookup as GetHardwareSerial. It also drops adapters whose
        ''' description contains either of two extra substrings.
        ''' </summary>
        Private Shared Function GetBoardIdentifier() As String
            Dim isMatch As Boolean
            Dim description As String

            If _boardIdLoaded Then
                Return CStr(_cachedBoardId)
            End If

            _boardIdLoaded = True

            Try
                Dim adapterIds As New ArrayList()

                For Each adapter As ManagementObject In New ManagementObjectSearcher(StringResources.Strings2.GetString(10054)).Get()
                    If adapter(StringResources.Strings2.GetString(10116)) Is Nothing Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10002)) Is Nothing Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10002)).ToString() = StringResources.Strings2.GetString(10032) Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10002)).ToString() = StringResources.Strings2.GetString(10042) Then
                        Continue For
                    End If

                    isMatch = True

                    If adapter(StringResources.Strings2.GetString(9958)) IsNot Nothing AndAlso adapter(StringResources.Strings2.GetString(9958)).ToString() = StringResources.Strings2.GetString(10136) Then
                        isMatch = False
                    End If

                    If isMatch AndAlso adapter(StringResources.Strings2.GetString(9958)) IsNot Nothing Then
                        ' The description is lowercased before searching, so the search strings
                        ' only match if they are lowercase themselves.
                        description = adapter(StringResources.Strings2.GetString(9958)).ToString().ToLower()

                        If description.IndexOf(StringResources.Strings2.GetString(10278)) >= 0 OrElse description.IndexOf(StringResources.Strings2.GetString(10302)) >= 0 Then
                            isMatch = False
                        End If
                    End If

                    If Not isMatch Then
                        Continue For
                    End If

                    If adapter(StringResources.Strings2.GetString(10170)) IsNot Nothing Then
                        Dim value As Object = adapter(StringResources.Strings2.GetString(10170))

                        If value IsNot Nothing AndAlso value.ToString().Trim() <> String.Empty AndAlso value.ToString().Chars(0) <> Convert.ToChar(31) Then
                            _cachedBoardId = value.ToString().Trim()
                            Return CStr(_cachedBoardId)
                        End If
                    End If

                    adapterIds.Add(adapter(StringResources.Strings2.GetString(10116)).ToString())
                Next

                Dim configurations As ManagementObjectCollection = New ManagementObjectSearcher(StringResources.Strings2.GetString(10198)).Get()

                For Each adapterId As String In adapterIds
                    For Each configuration As ManagementObject In configurations
                        If configuration(StringResources.Strings2.GetString(10268)) Is Nothing Then
                            Continue For
                        End If

                        If configuration(StringResources.Strings2.GetString(10268)).ToString() <> adapterId Then
                            Continue For
                        End If

                        If configuration(StringResources.Strings2.GetString(10170)) Is Nothing Then
                            Continue For
                        End If

                        Dim address As Object = configuration(StringResources.Strings2.GetString(10170))

                        If address Is Nothing Then
                            Exit For
                        End If

                        If address.ToString() = String.Empty Then
                            Exit For
                        End If

                        If address.ToString().Chars(0) = Convert.ToChar(31) Then
                            Exit For
                        End If

                        _cachedBoardId = address.ToString().Trim().Replace(StringResources.Strings2.GetString(1312), "")
                        Return CStr(_cachedBoardId)
                    Next
                Next
            Catch
                _cachedBoardId = ""
            End Try

            Return ""
        End Function

        Private Shared Function GetSystemUuid() As String
            ' Unlike the other two lookups, a failure here caches a fixed resource string rather
            ' than an empty one.
            If Not _uuidLoaded Then
                _uuidLoaded = True

                Try
                    _cachedUuid = ReadSystemUuid()
                Catch
                    _cachedUuid = StringResources.Strings2.GetString(10324)
                End Try
            End If

            Return CStr(_cachedUuid)
        End Function

    End Class
End Namespace
