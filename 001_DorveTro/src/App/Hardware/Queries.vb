Namespace App.Hardware
    Partial Friend NotInheritable Class AdapterHelpers
        Partial Friend Class Queries
            Private Shared _instance As Object

            ''' <summary>
            ''' PreserveSig returns the Win32 status code directly. bufferLength is passed in as the
            ''' buffer size and comes back as the size the call needs.
            ''' </summary>
            <System.Runtime.InteropServices.DllImport("iphlpapi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, _
            EntryPoint:="GetAdaptersInfo", ExactSpelling:=False, _
            PreserveSig:=True, SetLastError:=False)> _
            Public Shared Function GetAdaptersInfo(ByVal adapterInfo As System.IntPtr, _
            ByRef bufferLength As Long _
            ) As Integer
            End Function

            ''' <summary>
            ''' Formats every byte of the first adapter record only, using format resource 9858.
            ''' Returns an empty string when the call fails or throws.
            ''' </summary>
            Friend Shared Function GetMacAddress() As String
                Dim macAddresses As String = String.Empty
                Try
                    ' The first buffer holds one record. With more adapters the call returns 111
                    ' (ERROR_BUFFER_OVERFLOW) and sets structSize to the byte count it needs, so
                    ' the buffer is grown once and the call retried.
                    Dim structSize As Long = System.Runtime.InteropServices.Marshal.SizeOf(GetType(AdapterAddressInfo))
                    Dim pointer As System.IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(New System.IntPtr(structSize))
                    Dim retVal As Integer = GetAdaptersInfo(pointer, structSize)
                    If retVal = 111 Then
                        pointer = System.Runtime.InteropServices.Marshal.ReAllocHGlobal(pointer, New System.IntPtr(structSize))
                        retVal = GetAdaptersInfo(pointer, structSize)
                    End If
                    If retVal = 0 Then
                        Dim adapter As AdapterAddressInfo = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(pointer, GetType(AdapterAddressInfo)), AdapterAddressInfo)
                        Dim i As Integer = 0
                        ' The number of bytes to format is taken from adapter.Attributes.
                        Do While i < adapter.Attributes
                            macAddresses += adapter.Reserved(i).ToString(CStr(LookupResource(9858)))
                            i += 1
                        Loop
                    End If
                    ' The buffer is released whether or not the call succeeded.
                    System.Runtime.InteropServices.Marshal.FreeHGlobal(pointer)
                Catch
                End Try
                If macAddresses <> String.Empty Then Return macAddresses
                macAddresses = ""
                Return macAddresses
            End Function

            ''' <summary>
            ''' Returns one formatted string per adapter record. Addresses collected before any
            ''' exception are kept, and a failed call leaves the list empty.
            ''' </summary>
            Friend Shared Function GetMacAddresses() As String()
                Dim addresses As List(Of String) = New List(Of String)()
                Dim address As String = String.Empty
                Try
                    Dim structSize As Long = GetStructSize(GetType(AdapterAddressInfo))
                    Dim buffer As System.IntPtr = xUcoVrWQusFnmfIi4cF(New System.IntPtr(structSize))
                    Dim retVal As Integer = GetAdaptersInfo(buffer, structSize)
                    If retVal = 111 Then
                        buffer = ReAllocate(buffer, New System.IntPtr(structSize))
                        retVal = GetAdaptersInfo(buffer, structSize)
                    End If
                    If retVal <> 0 Then
                        FreeBuffer(buffer)
                    Else
                        ' The walk moves current and keeps buffer untouched, because the whole
                        ' chain lives in that one block and only its start may be freed.
                        Dim current As System.IntPtr = buffer
                        Do
                            ' Reset for each record so bytes do not carry over from the previous
                            ' adapter.
                            address = String.Empty
                            Dim adapter As AdapterAddressInfo = CType(ReadStructure(current, GetType(AdapterAddressInfo)), AdapterAddressInfo)
                            Dim index As Integer = 0
                            Do While index < adapter.Attributes
                                address = CStr(ni4TCAWzX8X1WE1JK0u(address, adapter.Reserved(index).ToString(CStr(LookupResource(9858)))))
                                index += 1
                            Loop
                            addresses.Add(address)
                            ' Handle is taken as the address of the next record, and IntPtr.Zero
                            ' ends the chain.
                            current = adapter.Handle
                        Loop While cqlIuZPDLZQT9qp1Ofy(current, System.IntPtr.Zero)
                        FreeBuffer(buffer)
                    End If
                Catch
                End Try
                Return CType(GfF5DMPEOw7MceRUO3E(addresses), String())
            End Function

            Public Sub New()
                ia3xw5PR2l8jrMv3yvP()
            End Sub

            Friend Shared Function ResolveTypeHandle(ByVal token As Integer) As System.RuntimeTypeHandle
                Return RuntimeHandles.TypeHandleResolver.FFqV7RAMggqAW(token)
            End Function

            Friend Shared Function TypeFromHandle(ByVal handle As System.RuntimeTypeHandle) As System.Type
                Return System.Type.GetTypeFromHandle(handle)
            End Function

            Friend Shared Function GetStructSize(ByVal structType As System.Type) As Integer
                Return System.Runtime.InteropServices.Marshal.SizeOf(structType)
            End Function

            Friend Shared Function ReAllocate(ByVal pointer As System.IntPtr, ByVal size As System.IntPtr) As System.IntPtr
                Return System.Runtime.InteropServices.Marshal.ReAllocHGlobal(pointer, size)
            End Function

            Friend Shared Function ReadStructure(ByVal pointer As System.IntPtr, ByVal structType As System.Type) As Object
                Return System.Runtime.InteropServices.Marshal.PtrToStructure(pointer, structType)
            End Function

            Friend Shared Function LookupResource(ByVal id As Integer) As Object
                Return StringResources.Strings2.xuCtsHmOK(id)
            End Function

            Friend Shared Sub FreeBuffer(ByVal pointer As System.IntPtr)
                System.Runtime.InteropServices.Marshal.FreeHGlobal(pointer)
            End Sub

            Friend Shared Function StringsEqual(ByVal first As Object, ByVal second As Object) As Boolean
                Return String.Equals(CStr(first), CStr(second))
            End Function

            Friend Shared Function IsInstanceMissing() As Boolean
                Return _instance Is Nothing
            End Function

            Friend Shared Function GetInstance() As Queries
                Return CType(_instance, Queries)
            End Function
        End Class
    End Class
End Namespace
