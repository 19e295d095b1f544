Imports System.Security.Cryptography
Imports System.Xml

Namespace App.Hardware
Partial Friend NotInheritable Class AdapterHelpers

#Region "RSAManaged"
    'Managed RSA implementation with public/private key support.


    Partial Friend Class PortableRsa
        Inherits RSA


        Private Shared CachedKey As Byte() = New Byte() {48, 32, 48, 12, 6, 8, 42, 134, 72, 134, 247, 13, 2, 0, 5, 0, 4, 16}
        Private ModulusValue As BigNumber
        Private PublicExponent As BigNumber
        Private PrimeP As BigNumber
        Private PrimeQ As BigNumber
        Private ExponentP As BigNumber
        Private ExponentQ As BigNumber
        Private Coefficient As BigNumber
        Private PrivateExponent As BigNumber

        Public Function VerifyHash(ByVal hash() As Byte, ByVal signature() As Byte) As Boolean

            Dim padded() As Byte  ' The decrypted padded signature
            Dim length As Integer
            Dim current As Byte

            ' An RSA signature consists of the PKCS#1 padded hash value of the signed data.
            'PKCS#1 padding has the following format (BYTES): 00 01 FF FF ... FF 00 ASN ID HASH.
            '"FF" is padding up to the total size of the key (so that the signature is the same length as the key).
            'The ASN ID is 18 bytes long and the HASH is 16 bytes long.

            ' make sure we received enough signature bytes
            If signature.Length <> ModulusLength Then
                Return False
            End If

            ' decrypt the signature with the public key
            padded = EncryptData(signature)

            If padded(0) <> 0 Then
                ' first byte of signature must be 0
                Return False
            End If

            If padded(1) <> 1 Then
                ' second byte of signature must be 1
                Return False
            End If

            length = padded.Length

            Dim index As Integer
            For index = 2 To length - 2
                current = padded(index)

                If current = 0 Then
                    ' the 00 byte ends the padding and is followed by the ASN padding for md5
                    index += 1

                    If length - index <> 34 Then
                        ' there must be exactly the ASN padding and the hash left
                        Return False
                    End If

                    If padded(index + 13) <> 5 Then
                        Return False
                    End If

                    padded(index + 13) = 0

                    If Not CompareBytes(padded, index, CachedKey, 0, 18) Then
                        ' verify the standard ASN.1 encoding stuff
                        Return False
                    End If

                    Return CompareBytes(padded, index + 18, hash, 0, 16)
                End If

                If current <> 255 Then
                    ' every other padding byte must be 0xFF
                    Return False
                End If
            Next

            ' no end of the padding was found
            Return False
        End Function

        Public Function VerifyData(ByVal data() As Byte, ByVal signature() As Byte) As Boolean

            Dim hash() As Byte

            ' get the hash value of the data
            hash = DirectCast(StringResources.Strings2.ComputeHash(data), Byte())

            ' verify that this hash is the hash value in the signature
            Return VerifyHash(hash, signature)
        End Function

        Public Overrides Function EncryptValue(ByVal rgb() As Byte) As Byte()
            Return EncryptData(rgb)
        End Function

        Public Overrides Function DecryptValue(ByVal rgb() As Byte) As Byte()
            Return DecryptData(rgb)
        End Function

        Public Overrides ReadOnly Property KeyExchangeAlgorithm() As String
            Get
                Return "RSA"
            End Get
        End Property

        Public Overrides ReadOnly Property SignatureAlgorithm() As String
            Get
                Return "RSA/PKCS#1 Type-1"
            End Get
        End Property

        Public Overrides Property KeySize() As Integer
            Get
                ' the modulus length in bytes times 8 gives the key size in bits
                Return ModulusLength * 8
            End Get
            Set(ByVal value As Integer)
                Throw New ArgumentException
            End Set
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' clear the key data
            PrivateExponent = Nothing
            Coefficient = Nothing
            ExponentQ = Nothing
            ExponentP = Nothing
            PrimeQ = Nothing
            PrimeP = Nothing
            PublicExponent = Nothing
            ModulusValue = Nothing
        End Sub

        Private Function CompareBytes(ByVal first() As Byte, ByVal firstOffset As Integer, ByVal second() As Byte, ByVal secondOffset As Integer, ByVal count As Integer) As Boolean
            For m = 0 To count - 1
                If first(m + firstOffset) <> second(m + secondOffset) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Private Function PadToLength(ByVal data() As Byte, ByVal length As Integer) As Byte()

            Dim dataLength As Integer
            Dim result() As Byte

            dataLength = data.Length

            ' must be lesser than our intended array length
            If dataLength < length Then
                result = New Byte(length - 1) {}

                Dim padding As Integer = length - dataLength

                For m = 0 To padding - 1
                    result(m) = 0
                Next

                Array.Copy(data, 0, result, padding, dataLength)
                Return result

            End If

            ' we already have the expected length
            Return data

        End Function

        Private Function ReadBigNumber(ByVal reader As XmlReader, ByVal name As String, ByVal expectedName As String, ByRef value As BigNumber) As Boolean
            If Not (0 = String.Compare(name, expectedName, True)) Then
                Return False
            Else
                value = New BigNumber(Convert.FromBase64String(reader.ReadString))
                reader.ReadEndElement()
                Return True
            End If
        End Function

    End Class

#End Region

#Region "BigInteger"
#Region "SafeBigInteger"

    ' This implementation of BigInteger uses no unsafe code. The BigInteger class
    'has been created to provide for minimal support for the RSA encryption algorithm.


    Partial Friend Class BigNumber

        Friend DataLength As UInteger

        Friend Data As UInteger()

        Public Sub New(ByVal sign As ModularPair, ByVal length As UInteger)
            ' allocates room for the given number of digits

            DataLength = 1
            Data = New UInteger(CInt(length) - 1) {}
            DataLength = length
        End Sub

        Public Sub New(ByVal source As BigNumber, ByVal length As UInteger)
            ' this is a private constructor to create a copy of a given BigInteger
            Dim index As Integer

            DataLength = 1

            Data = New UInteger(CInt(length) - 1) {}

            ' copy the digits of the source
            For index = 0 To CInt(source.DataLength) - 1
                Data(index) = source.Data(index)
            Next

            DataLength = source.DataLength
        End Sub

        Public Sub New(ByVal bytes() As Byte)
            ' This constructor initializes a BigInteger given the big-endian number as a byte array.

            Dim remainder As Integer
            Dim position As Integer
            Dim index As Integer

            ' the number of whole dwords in the byte array
            DataLength = CUInt(bytes.Length >> 2)

            ' calculate the number of bytes left over, which need one more dword
            remainder = bytes.Length And &H3

            If (remainder <> 0) Then
                DataLength += 1UI
            End If

            ' assign an unsigned integer array of the needed length
            Data = New UInteger(CInt(DataLength) - 1) {}

            If (bytes.Length <> 0) Then
                ' read the big-endian number from its end, so that the least
                'significant dword is stored first.
                position = bytes.Length - 1

                For index = 0 To position - 3 Step 4

                    ' convert four bytes into one 32bit unsigned integer
                    Data(index >> 2) = (CUInt(bytes(position - 3)) << 24) Or (CUInt(bytes(position - 2)) << 16) Or (CUInt(bytes(position - 1)) << 8) Or CUInt(bytes(position))

                    ' decrement 4 byte pointer
                    position -= 4
                Next

            End If

            ' now get the remaining bytes into the most significant dword (the
            'big-endian byte array has the most significant byte of the number first).
            If (remainder = 3) Then
                ' top dword holds the first 3 bytes
                Data(CInt(DataLength) - 1) = (CUInt(bytes(0)) << 16) Or (CUInt(bytes(1)) << 8) Or CUInt(bytes(2))

            ElseIf (remainder = 2) Then
                ' top dword holds the first 2 bytes
                Data(CInt(DataLength) - 1) = (CUInt(bytes(0)) << 8) Or CUInt(bytes(1))

            ElseIf (remainder = 1) Then
                ' top dword holds only the first byte
                Data(CInt(DataLength) - 1) = CUInt(bytes(0))
            End If

            Normalize()

        End Sub

        Public Sub New(ByVal value As UInteger)
            ' this is only used internally and only for creating 1-element BigIntegers
            DataLength = 1

            Data = New UInteger() {value}
        End Sub

        Public Sub New(ByVal value As ULong)
            ' creates a 2-element BigInteger, shortened to its used digits
            DataLength = 1

            Dim low As UInteger = CUInt(value And &HFFFFFFFFUL)
            Dim high As UInteger = CUInt(value >> 32)

            Data = New UInteger() {low, high}
            DataLength = 2

            Normalize()
        End Sub

        Public Shared Widening Operator CType(ByVal value As UInteger) As BigNumber
            Return New BigNumber(value)
        End Operator


        Public Shared Widening Operator CType(ByVal value As Integer) As BigNumber
            If value < 0 Then
                Throw New ArgumentOutOfRangeException("a",
                    "Value of BigInteger must be positive.")
            End If
            Return New BigNumber(CType(value, UInteger))
        End Operator

        Public Shared Widening Operator CType(ByVal value As ULong) As BigNumber
            Return New BigNumber(value)
        End Operator


        Public Shared Operator +(ByVal left As BigNumber, ByVal right As BigNumber) As BigNumber
            ' argument special case: first or second argument is zero
            If left = 0UI Then
                ' Adding to 0 gives the other number
                Return New BigNumber(right)
            End If

            If right = 0UI Then
                ' Adding 0 gives the same number
                Return New BigNumber(left)
            End If

            Return AddValues(left, right)

        End Operator


        Public Shared Operator -(ByVal left As BigNumber, ByVal right As BigNumber) As BigNumber
            ' subtracting 0 gives the same number
            If right = 0UI Then
                Return New BigNumber(left)
            End If

            ' the result would be negative
            If left = 0UI Then
                Throw New ArithmeticException()
            End If

            Dim comparison As ModularPair = CompareValues(left, right)

            Select Case comparison
                Case ModularPair.LessThan
                    Throw New ArithmeticException()
                Case ModularPair.Equal
                    Return 0
                Case ModularPair.GreaterThan
                    Return SubtractValues(left, right)
            End Select

            Throw New Exception()
        End Operator

        Public Shared Operator Mod(ByVal value As BigNumber, ByVal divisor As Integer) As Integer

            If (divisor > 0) Then
                Return CInt(ModValue(value, CUInt(divisor)))
            End If

            Return -CInt(ModValue(value, CUInt(-divisor)))
        End Operator

    End Class


    'class BigInteger

#End Region


#End Region

End Class
End Namespace
